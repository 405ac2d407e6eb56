/*
 * Runs the main mail window: a folder tree, a message list, a preview pane and an attachment list,
 * all backed by one database file. The message tables are loaded into the shared
 * AppCommon.DbExDataMd1/Md2 tables and views. FormMain_Load creates or validates the file, reads
 * settings and builds the tree from XML stored in it, and later tree edits go back through
 * saveTreeView. Selecting a folder filters AppCommon.DvMd1 by its node id to fill the list, and
 * the focused item drives the preview. Sending and receiving run on pool threads while the UI
 * thread polls flags, so the list and status helpers marshal back through Invoke.
 */
using System;
using System.Xml;
using System.IO;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Resources;
using System.Windows.Forms;
using System.Data;
using System.Text;
using System.Security.Cryptography;

using Telsano.Setting;
using Telsano.Net;
using Telsano.Mail;
using Telsano.Data;
using Telsano.Utility;
using Telsano.IO;

namespace MailMgr
{
	/// <summary>
	/// メインフォーム。
	/// </summary>
	public class FormMain : Form
	{
		/// <summary>
		/// 改行文字コード。
		/// </summary>
		private const string CRLF = "\r\n";

		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.IContainer components;

		#region Window
		/// <summary>
		/// Menu items whose Click handlers are wired in InitializeComponent. setupMenu and
		/// setupControlsForCurrentEdition toggle their Enabled state, and several of their Text
		/// values are reused as captions when the context menus are rebuilt.
		/// </summary>
		private MenuStrip menuStrip1;
		private ToolStripMenuItem menuFile;
		private ToolStripMenuItem menuFileImport;
		private ToolStripMenuItem menuFileExport;
		private ToolStripSeparator menuFileLine1;
		private ToolStripMenuItem menuFileCompact;
		private ToolStripMenuItem menuFileDeleteTemp;
		private ToolStripSeparator menuFileLine2;
		private ToolStripMenuItem menuFileExit;
		private ToolStripMenuItem menuFolder;
		private ToolStripMenuItem menuFolderNew;
		private ToolStripMenuItem menuFolderDelete;
		private ToolStripMenuItem menuFolderRename;
		private ToolStripSeparator menuFolderLine1;
		private ToolStripMenuItem menuFolderSortAll;
		private ToolStripMenuItem menuFolderSortCurrent;
		private ToolStripSeparator menuFolderLine2;
		private ToolStripMenuItem menuFolderEmptyTrashBox;
		private ToolStripMenuItem menuMail;
		private ToolStripMenuItem menuMailNew;
		private ToolStripMenuItem menuMailRe;
		private ToolStripMenuItem menuMailFw;
		private ToolStripSeparator menuMailLine1;
		private ToolStripMenuItem menuMailEdit;
		private ToolStripSeparator menuMailLine2;
		private ToolStripMenuItem menuMailSR;
		/// <summary>
		/// Hosts image-only buttons. toolStrip1_ItemClicked dispatches by the clicked item's index
		/// in this strip, so the item order set in InitializeComponent, with the separator at index
		/// 3, is part of the behaviour.
		/// </summary>
		private ToolStrip toolStrip1;
		private ToolStripMenuItem menuMailSend;
		private ToolStripMenuItem menuMailReceive;
		private ToolStripMenuItem menuMailBreak;
		private ToolStripSeparator menuMailLine3;
		private ToolStripMenuItem menuMailOpened;
		private ToolStripMenuItem menuMailUnopened;
		private ToolStripSeparator menuMailLine4;
		private ToolStripMenuItem menuMailOpenAttachment;
		private ToolStripMenuItem menuMailSaveAttachment;
		private ToolStripMenuItem menuMailDeleteAttachment;
		private ToolStripSeparator menuMailLine5;
		private ToolStripMenuItem menuMailDevelopAttachedMessage;
		private ToolStripSeparator menuMailLine6;
		private ToolStripMenuItem menuMailDelete;
		private ToolStripSeparator menuMailLine7;
		private ToolStripMenuItem menuMailSource;
		private ToolStripMenuItem menuMailReloadFromSource;
		private ToolStripMenuItem menuTool;
		private ToolStripMenuItem menuToolSetup;
		private ToolStripSeparator menuToolLine1;
		private ToolStripMenuItem menuToolAddressBook;
		private ToolStripSeparator menuToolLine2;
		private ToolStripMenuItem menuToolBeginDialup;
		private ToolStripMenuItem menuToolEndDialup;
		private ToolStripMenuItem menuHelp;
		private ToolStripMenuItem menuHelpReadme;
		private ToolStripMenuItem menuHelpUpdateCheck;
		private ToolStripMenuItem menuHelpWebsite;
		private ToolStripMenuItem menuHelpAbout;
		/// <summary>
		/// Buttons 1 to 7 occupy indices 0-2 and 4-7 of toolStrip1. toolStripButton7 is the one
		/// setupControlsForCurrentEdition disables in the light edition.
		/// </summary>
		private ToolStripButton toolStripButton1;
		private ToolStripButton toolStripButton2;
		private ToolStripButton toolStripButton3;
		private ToolStripSeparator toolStripSeparator1;
		private ToolStripButton toolStripButton4;
		private ToolStripButton toolStripButton5;
		private ToolStripButton toolStripButton6;
		private ToolStripButton toolStripButton7;
		private StatusStrip statusStrip1;
		private SplitContainer splitContainer1;
		/// <summary>
		/// Folder tree. Each node's Tag is a TreeNodeTag whose NodeId links the folder to md1tbl
		/// rows through md1_nodeid. Its NodeName is non-empty only for the six system folders.
		/// </summary>
		private TreeView treeView1;
		private SplitContainer splitContainer2;
		/// <summary>
		/// Message list in Details view, with eight columns added in FormMain_Load. Each item's Tag
		/// is a MessageListViewItemTag. The focused item, not merely a selected one, decides what
		/// displayCurrentMessage shows.
		/// </summary>
		private ListView listViewMessage;
		/// <summary>
		/// Attachment list for the displayed message. Each item's Tag is an
		/// AppPartMessageListViewItemTag carrying type, file name, encoding and cache id, which the
		/// open, save and delete attachment handlers pass on to AppCommon.
		/// </summary>
		private ListView listViewPartMessage;
		/// <summary>
		/// Read-only body view. displayCurrentMessage fills it from md2_text, and
		/// menuMailSource_Click replaces it with the raw source text.
		/// </summary>
		private RichTextBox richDisplayText;
		/// <summary>
		/// Header labels whose placeholder text displayCurrentMessage restores when no message is
		/// focused. UseMnemonic is off, so an ampersand in a sender or subject is shown literally.
		/// </summary>
		private Label labelHeader2;
		private Label labelHeader1;
		#endregion
		/// <summary>
		/// Images 0 to 5 are assigned to the Root, Receive, Send, Sent, Draft and Trash folders by
		/// setupTreeView_Sub2. treeView1 uses images 6 and 7 as the default and selected image for
		/// user folders.
		/// </summary>
		private ImageList imageTreeView;
		/// <summary>
		/// Holds a single image at index 0, which getMessageListViewItem assigns to messages
		/// flagged as having attachments.
		/// </summary>
		private ImageList imageListViewMessage;
		/// <summary>
		/// Starts empty. attachmentListAddItem appends one icon per listed attachment and points
		/// the new item at the last image.
		/// </summary>
		private ImageList imageListPartMessage;
		/// <summary>
		/// Shows the folder path from setupStatusBar, or progress text pushed by the send and
		/// receive threads through setStatusBarText.
		/// </summary>
		private ToolStripStatusLabel toolStripStatusLabel1;

		#region 初期化
		/// <summary>
		/// コンストラクタ。
		/// </summary>
		public FormMain()
		{
			// Builds all designer controls; the fields in the Window region are usable only after
			// this call.
			InitializeComponent();
		}

		/// <summary>
		/// コンテナを破棄する前に示されます、リソースを消去してください。
		/// </summary>
		/// <param name="disposing">マネージド リソースを破棄する場合は true を、それ以外の場合は false を示されます。</param>
		protected override void Dispose( bool disposing )
		{
			// Only a disposing call releases the designer container, which owns the three
			// ImageList components created with it.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Designer-generated layout: creates the controls, wires the event handlers used below,
		/// and pulls images and the icon from the form's resources. Layout is suspended during
		/// setup and resumed at the end, so sizes are computed once after every property is set.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMain));
			this.menuStrip1 = new System.Windows.Forms.MenuStrip();
			this.menuFile = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFileImport = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFileExport = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFileLine1 = new System.Windows.Forms.ToolStripSeparator();
			this.menuFileCompact = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFileDeleteTemp = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFileLine2 = new System.Windows.Forms.ToolStripSeparator();
			this.menuFileExit = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFolder = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFolderNew = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFolderDelete = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFolderRename = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFolderLine1 = new System.Windows.Forms.ToolStripSeparator();
			this.menuFolderSortAll = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFolderSortCurrent = new System.Windows.Forms.ToolStripMenuItem();
			this.menuFolderLine2 = new System.Windows.Forms.ToolStripSeparator();
			this.menuFolderEmptyTrashBox = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMail = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailNew = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailRe = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailFw = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailLine1 = new System.Windows.Forms.ToolStripSeparator();
			this.menuMailEdit = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailLine2 = new System.Windows.Forms.ToolStripSeparator();
			this.menuMailSR = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailSend = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailReceive = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailBreak = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailLine3 = new System.Windows.Forms.ToolStripSeparator();
			this.menuMailOpened = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailUnopened = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailLine4 = new System.Windows.Forms.ToolStripSeparator();
			this.menuMailOpenAttachment = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailSaveAttachment = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailDeleteAttachment = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailLine5 = new System.Windows.Forms.ToolStripSeparator();
			this.menuMailDevelopAttachedMessage = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailLine6 = new System.Windows.Forms.ToolStripSeparator();
			this.menuMailDelete = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailLine7 = new System.Windows.Forms.ToolStripSeparator();
			this.menuMailSource = new System.Windows.Forms.ToolStripMenuItem();
			this.menuMailReloadFromSource = new System.Windows.Forms.ToolStripMenuItem();
			this.menuTool = new System.Windows.Forms.ToolStripMenuItem();
			this.menuToolSetup = new System.Windows.Forms.ToolStripMenuItem();
			this.menuToolLine1 = new System.Windows.Forms.ToolStripSeparator();
			this.menuToolAddressBook = new System.Windows.Forms.ToolStripMenuItem();
			this.menuToolLine2 = new System.Windows.Forms.ToolStripSeparator();
			this.menuToolBeginDialup = new System.Windows.Forms.ToolStripMenuItem();
			this.menuToolEndDialup = new System.Windows.Forms.ToolStripMenuItem();
			this.menuHelp = new System.Windows.Forms.ToolStripMenuItem();
			this.menuHelpReadme = new System.Windows.Forms.ToolStripMenuItem();
			this.menuHelpUpdateCheck = new System.Windows.Forms.ToolStripMenuItem();
			this.menuHelpWebsite = new System.Windows.Forms.ToolStripMenuItem();
			this.menuHelpAbout = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStrip1 = new System.Windows.Forms.ToolStrip();
			this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton2 = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton3 = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripButton4 = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton5 = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton6 = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton7 = new System.Windows.Forms.ToolStripButton();
			this.statusStrip1 = new System.Windows.Forms.StatusStrip();
			this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.treeView1 = new System.Windows.Forms.TreeView();
			this.imageTreeView = new System.Windows.Forms.ImageList(this.components);
			this.splitContainer2 = new System.Windows.Forms.SplitContainer();
			this.listViewMessage = new System.Windows.Forms.ListView();
			this.imageListViewMessage = new System.Windows.Forms.ImageList(this.components);
			this.listViewPartMessage = new System.Windows.Forms.ListView();
			this.imageListPartMessage = new System.Windows.Forms.ImageList(this.components);
			this.richDisplayText = new System.Windows.Forms.RichTextBox();
			this.labelHeader2 = new System.Windows.Forms.Label();
			this.labelHeader1 = new System.Windows.Forms.Label();
			this.menuStrip1.SuspendLayout();
			this.toolStrip1.SuspendLayout();
			this.statusStrip1.SuspendLayout();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.splitContainer2.Panel1.SuspendLayout();
			this.splitContainer2.Panel2.SuspendLayout();
			this.splitContainer2.SuspendLayout();
			this.SuspendLayout();
			// 
			// menuStrip1
			// 
			this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuFile,
            this.menuFolder,
            this.menuMail,
            this.menuTool,
            this.menuHelp});
			this.menuStrip1.Location = new System.Drawing.Point(0, 0);
			this.menuStrip1.Name = "menuStrip1";
			this.menuStrip1.Size = new System.Drawing.Size(792, 24);
			this.menuStrip1.TabIndex = 0;
			this.menuStrip1.Text = "menuStrip1";
			// 
			// menuFile
			// 
			this.menuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuFileImport,
            this.menuFileExport,
            this.menuFileLine1,
            this.menuFileCompact,
            this.menuFileDeleteTemp,
            this.menuFileLine2,
            this.menuFileExit});
			this.menuFile.Name = "menuFile";
			this.menuFile.Size = new System.Drawing.Size(211, 20);
			this.menuFile.Text = "&File";
			// 
			// menuFileImport
			// 
			this.menuFileImport.Name = "menuFileImport";
			this.menuFileImport.Size = new System.Drawing.Size(442, 22);
			this.menuFileImport.Text = "&Import";
			this.menuFileImport.Click += new System.EventHandler(this.menuFileImport_Click);
			// 
			// menuFileExport
			// 
			this.menuFileExport.Name = "menuFileExport";
			this.menuFileExport.Size = new System.Drawing.Size(442, 22);
			this.menuFileExport.Text = "&Export";
			this.menuFileExport.Click += new System.EventHandler(this.menuFileExport_Click);
			// 
			// menuFileLine1
			// 
			this.menuFileLine1.Name = "menuFileLine1";
			this.menuFileLine1.Size = new System.Drawing.Size(439, 6);
			// 
			// menuFileCompact
			// 
			this.menuFileCompact.Name = "menuFileCompact";
			this.menuFileCompact.Size = new System.Drawing.Size(442, 22);
			this.menuFileCompact.Text = "&Compact Data File";
			this.menuFileCompact.Click += new System.EventHandler(this.menuFileCompact_Click);
			// 
			// menuFileDeleteTemp
			// 
			this.menuFileDeleteTemp.Name = "menuFileDeleteTemp";
			this.menuFileDeleteTemp.Size = new System.Drawing.Size(442, 22);
			this.menuFileDeleteTemp.Text = "&Delete Temporary Files";
			this.menuFileDeleteTemp.Click += new System.EventHandler(this.menuFileDeleteTemp_Click);
			// 
			// menuFileLine2
			// 
			this.menuFileLine2.Name = "menuFileLine2";
			this.menuFileLine2.Size = new System.Drawing.Size(439, 6);
			// 
			// menuFileExit
			// 
			this.menuFileExit.Name = "menuFileExit";
			this.menuFileExit.Size = new System.Drawing.Size(442, 22);
			this.menuFileExit.Text = "E&xit";
			this.menuFileExit.Click += new System.EventHandler(this.menuFileExit_Click);
			// 
			// menuFolder
			// 
			this.menuFolder.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuFolderNew,
            this.menuFolderDelete,
            this.menuFolderRename,
            this.menuFolderLine1,
            this.menuFolderSortAll,
            this.menuFolderSortCurrent,
            this.menuFolderLine2,
            this.menuFolderEmptyTrashBox});
			this.menuFolder.Name = "menuFolder";
			this.menuFolder.Size = new System.Drawing.Size(226, 20);
			this.menuFolder.Text = "F&older";
			// 
			// menuFolderNew
			// 
			this.menuFolderNew.Name = "menuFolderNew";
			this.menuFolderNew.Size = new System.Drawing.Size(416, 22);
			this.menuFolderNew.Text = "&New";
			this.menuFolderNew.Click += new System.EventHandler(this.menuFolderNew_Click);
			// 
			// menuFolderDelete
			// 
			this.menuFolderDelete.Name = "menuFolderDelete";
			this.menuFolderDelete.Size = new System.Drawing.Size(416, 22);
			this.menuFolderDelete.Text = "&Delete";
			this.menuFolderDelete.Click += new System.EventHandler(this.menuFolderDelete_Click);
			// 
			// menuFolderRename
			// 
			this.menuFolderRename.Name = "menuFolderRename";
			this.menuFolderRename.Size = new System.Drawing.Size(416, 22);
			this.menuFolderRename.Text = "&Rename";
			this.menuFolderRename.Click += new System.EventHandler(this.menuFolderRename_Click);
			// 
			// menuFolderLine1
			// 
			this.menuFolderLine1.Name = "menuFolderLine1";
			this.menuFolderLine1.Size = new System.Drawing.Size(413, 6);
			// 
			// menuFolderSortAll
			// 
			this.menuFolderSortAll.Name = "menuFolderSortAll";
			this.menuFolderSortAll.Size = new System.Drawing.Size(416, 22);
			this.menuFolderSortAll.Text = "Sort &All Folders";
			this.menuFolderSortAll.Click += new System.EventHandler(this.menuFolderSortAll_Click);
			// 
			// menuFolderSortCurrent
			// 
			this.menuFolderSortCurrent.Name = "menuFolderSortCurrent";
			this.menuFolderSortCurrent.Size = new System.Drawing.Size(416, 22);
			this.menuFolderSortCurrent.Text = "Sort &Current Folder";
			this.menuFolderSortCurrent.Click += new System.EventHandler(this.menuFolderSortCurrent_Click);
			// 
			// menuFolderLine2
			// 
			this.menuFolderLine2.Name = "menuFolderLine2";
			this.menuFolderLine2.Size = new System.Drawing.Size(413, 6);
			// 
			// menuFolderEmptyTrashBox
			// 
			this.menuFolderEmptyTrashBox.Name = "menuFolderEmptyTrashBox";
			this.menuFolderEmptyTrashBox.Size = new System.Drawing.Size(416, 22);
			this.menuFolderEmptyTrashBox.Text = "&Empty Trash Box";
			this.menuFolderEmptyTrashBox.Click += new System.EventHandler(this.menuFolderEmptyTrashBox_Click);
			// 
			// menuMail
			// 
			this.menuMail.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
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
			this.menuMail.Name = "menuMail";
			this.menuMail.Size = new System.Drawing.Size(209, 20);
			this.menuMail.Text = "&Mail";
			// 
			// menuMailNew
			// 
			this.menuMailNew.Name = "menuMailNew";
			this.menuMailNew.Size = new System.Drawing.Size(493, 22);
			this.menuMailNew.Text = "&New";
			this.menuMailNew.Click += new System.EventHandler(this.menuMailNew_Click);
			// 
			// menuMailRe
			// 
			this.menuMailRe.Name = "menuMailRe";
			this.menuMailRe.Size = new System.Drawing.Size(493, 22);
			this.menuMailRe.Text = "&Reply";
			this.menuMailRe.Click += new System.EventHandler(this.menuMailRe_Click);
			// 
			// menuMailFw
			// 
			this.menuMailFw.Name = "menuMailFw";
			this.menuMailFw.Size = new System.Drawing.Size(493, 22);
			this.menuMailFw.Text = "&Forward";
			this.menuMailFw.Click += new System.EventHandler(this.menuMailFw_Click);
			// 
			// menuMailLine1
			// 
			this.menuMailLine1.Name = "menuMailLine1";
			this.menuMailLine1.Size = new System.Drawing.Size(490, 6);
			// 
			// menuMailEdit
			// 
			this.menuMailEdit.Name = "menuMailEdit";
			this.menuMailEdit.Size = new System.Drawing.Size(493, 22);
			this.menuMailEdit.Text = "Re&edit";
			this.menuMailEdit.Click += new System.EventHandler(this.menuMailEdit_Click);
			// 
			// menuMailLine2
			// 
			this.menuMailLine2.Name = "menuMailLine2";
			this.menuMailLine2.Size = new System.Drawing.Size(490, 6);
			// 
			// menuMailSR
			// 
			this.menuMailSR.Name = "menuMailSR";
			this.menuMailSR.Size = new System.Drawing.Size(493, 22);
			this.menuMailSR.Text = "Send &and Receive";
			this.menuMailSR.Click += new System.EventHandler(this.menuMailSR_Click);
			// 
			// menuMailSend
			// 
			this.menuMailSend.Name = "menuMailSend";
			this.menuMailSend.Size = new System.Drawing.Size(493, 22);
			this.menuMailSend.Text = "&Send";
			this.menuMailSend.Click += new System.EventHandler(this.menuMailSend_Click);
			// 
			// menuMailReceive
			// 
			this.menuMailReceive.Name = "menuMailReceive";
			this.menuMailReceive.Size = new System.Drawing.Size(493, 22);
			this.menuMailReceive.Text = "Re&ceive";
			this.menuMailReceive.Click += new System.EventHandler(this.menuMailReceive_Click);
			// 
			// menuMailBreak
			// 
			this.menuMailBreak.Name = "menuMailBreak";
			this.menuMailBreak.Size = new System.Drawing.Size(493, 22);
			this.menuMailBreak.Text = "&Break Send and Receive";
			this.menuMailBreak.Click += new System.EventHandler(this.menuMailBreak_Click);
			// 
			// menuMailLine3
			// 
			this.menuMailLine3.Name = "menuMailLine3";
			this.menuMailLine3.Size = new System.Drawing.Size(490, 6);
			// 
			// menuMailOpened
			// 
			this.menuMailOpened.Name = "menuMailOpened";
			this.menuMailOpened.Size = new System.Drawing.Size(493, 22);
			this.menuMailOpened.Text = "Set to &Opened State";
			this.menuMailOpened.Click += new System.EventHandler(this.menuMailOpened_Click);
			// 
			// menuMailUnopened
			// 
			this.menuMailUnopened.Name = "menuMailUnopened";
			this.menuMailUnopened.Size = new System.Drawing.Size(493, 22);
			this.menuMailUnopened.Text = "Set to &Unopened State";
			this.menuMailUnopened.Click += new System.EventHandler(this.menuMailUnopened_Click);
			// 
			// menuMailLine4
			// 
			this.menuMailLine4.Name = "menuMailLine4";
			this.menuMailLine4.Size = new System.Drawing.Size(490, 6);
			// 
			// menuMailOpenAttachment
			// 
			this.menuMailOpenAttachment.Name = "menuMailOpenAttachment";
			this.menuMailOpenAttachment.Size = new System.Drawing.Size(493, 22);
			this.menuMailOpenAttachment.Text = "O&pen Attachments";
			this.menuMailOpenAttachment.Click += new System.EventHandler(this.menuMailOpenAttachment_Click);
			// 
			// menuMailSaveAttachment
			// 
			this.menuMailSaveAttachment.Name = "menuMailSaveAttachment";
			this.menuMailSaveAttachment.Size = new System.Drawing.Size(493, 22);
			this.menuMailSaveAttachment.Text = "Sa&ve Attachments";
			this.menuMailSaveAttachment.Click += new System.EventHandler(this.menuMailSaveAttachment_Click);
			// 
			// menuMailDeleteAttachment
			// 
			this.menuMailDeleteAttachment.Name = "menuMailDeleteAttachment";
			this.menuMailDeleteAttachment.Size = new System.Drawing.Size(493, 22);
			this.menuMailDeleteAttachment.Text = "Dele&te Attachments";
			this.menuMailDeleteAttachment.Click += new System.EventHandler(this.menuMailDeleteAttachment_Click);
			// 
			// menuMailLine5
			// 
			this.menuMailLine5.Name = "menuMailLine5";
			this.menuMailLine5.Size = new System.Drawing.Size(490, 6);
			// 
			// menuMailDevelopAttachedMessage
			// 
			this.menuMailDevelopAttachedMessage.Name = "menuMailDevelopAttachedMessage";
			this.menuMailDevelopAttachedMessage.Size = new System.Drawing.Size(493, 22);
			this.menuMailDevelopAttachedMessage.Text = "Deve&lop Attached Message";
			this.menuMailDevelopAttachedMessage.Click += new System.EventHandler(this.menuMailDevelopAttachedMessage_Click);
			// 
			// menuMailLine6
			// 
			this.menuMailLine6.Name = "menuMailLine6";
			this.menuMailLine6.Size = new System.Drawing.Size(490, 6);
			// 
			// menuMailDelete
			// 
			this.menuMailDelete.Name = "menuMailDelete";
			this.menuMailDelete.Size = new System.Drawing.Size(493, 22);
			this.menuMailDelete.Text = "&Delete Mail";
			this.menuMailDelete.Click += new System.EventHandler(this.menuMailDelete_Click);
			// 
			// menuMailLine7
			// 
			this.menuMailLine7.Name = "menuMailLine7";
			this.menuMailLine7.Size = new System.Drawing.Size(490, 6);
			// 
			// menuMailSource
			// 
			this.menuMailSource.Name = "menuMailSource";
			this.menuMailSource.Size = new System.Drawing.Size(493, 22);
			this.menuMailSource.Text = "D&isplay Source Message";
			this.menuMailSource.Click += new System.EventHandler(this.menuMailSource_Click);
			// 
			// menuMailReloadFromSource
			// 
			this.menuMailReloadFromSource.Name = "menuMailReloadFromSource";
			this.menuMailReloadFromSource.Size = new System.Drawing.Size(493, 22);
			this.menuMailReloadFromSource.Text = "Reload Fro&m Source Message";
			this.menuMailReloadFromSource.Click += new System.EventHandler(this.menuMailReloadFromSource_Click);
			// 
			// menuTool
			// 
			this.menuTool.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuToolSetup,
            this.menuToolLine1,
            this.menuToolAddressBook,
            this.menuToolLine2,
            this.menuToolBeginDialup,
            this.menuToolEndDialup});
			this.menuTool.Name = "menuTool";
			this.menuTool.Size = new System.Drawing.Size(215, 20);
			this.menuTool.Text = "&Tools";
			// 
			// menuToolSetup
			// 
			this.menuToolSetup.Name = "menuToolSetup";
			this.menuToolSetup.Size = new System.Drawing.Size(464, 22);
			this.menuToolSetup.Text = "&Setup";
			this.menuToolSetup.Click += new System.EventHandler(this.menuToolSetup_Click);
			// 
			// menuToolLine1
			// 
			this.menuToolLine1.Name = "menuToolLine1";
			this.menuToolLine1.Size = new System.Drawing.Size(461, 6);
			// 
			// menuToolAddressBook
			// 
			this.menuToolAddressBook.Name = "menuToolAddressBook";
			this.menuToolAddressBook.Size = new System.Drawing.Size(464, 22);
			this.menuToolAddressBook.Text = "&Address Book";
			this.menuToolAddressBook.Click += new System.EventHandler(this.menuToolAddressBook_Click);
			// 
			// menuToolLine2
			// 
			this.menuToolLine2.Name = "menuToolLine2";
			this.menuToolLine2.Size = new System.Drawing.Size(461, 6);
			// 
			// menuToolBeginDialup
			// 
			this.menuToolBeginDialup.Name = "menuToolBeginDialup";
			this.menuToolBeginDialup.Size = new System.Drawing.Size(464, 22);
			this.menuToolBeginDialup.Text = "&Begin Dial-up Connection";
			this.menuToolBeginDialup.Click += new System.EventHandler(this.menuToolBeginDialup_Click);
			// 
			// menuToolEndDialup
			// 
			this.menuToolEndDialup.Name = "menuToolEndDialup";
			this.menuToolEndDialup.Size = new System.Drawing.Size(464, 22);
			this.menuToolEndDialup.Text = "&End Dial-up Connection";
			this.menuToolEndDialup.Click += new System.EventHandler(this.menuToolEndDialup_Click);
			// 
			// menuHelp
			// 
			this.menuHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuHelpReadme,
            this.menuHelpUpdateCheck,
            this.menuHelpWebsite,
            this.menuHelpAbout});
			this.menuHelp.Name = "menuHelp";
			this.menuHelp.Size = new System.Drawing.Size(211, 20);
			this.menuHelp.Text = "&Help";
			// 
			// menuHelpReadme
			// 
			this.menuHelpReadme.Name = "menuHelpReadme";
			this.menuHelpReadme.Size = new System.Drawing.Size(432, 22);
			this.menuHelpReadme.Text = "&Readme";
			this.menuHelpReadme.Click += new System.EventHandler(this.menuHelpReadme_Click);
			// 
			// menuHelpUpdateCheck
			// 
			this.menuHelpUpdateCheck.Name = "menuHelpUpdateCheck";
			this.menuHelpUpdateCheck.Size = new System.Drawing.Size(432, 22);
			this.menuHelpUpdateCheck.Text = "&Check Latest Release";
			this.menuHelpUpdateCheck.Click += new System.EventHandler(this.menuHelpUpdateCheck_Click);
			// 
			// menuHelpWebsite
			// 
			this.menuHelpWebsite.Name = "menuHelpWebsite";
			this.menuHelpWebsite.Size = new System.Drawing.Size(432, 22);
			this.menuHelpWebsite.Text = "A&sterworld";
			this.menuHelpWebsite.Click += new System.EventHandler(this.menuHelpWebsite_Click);
			// 
			// menuHelpAbout
			// 
			this.menuHelpAbout.Name = "menuHelpAbout";
			this.menuHelpAbout.Size = new System.Drawing.Size(432, 22);
			this.menuHelpAbout.Text = "&About";
			this.menuHelpAbout.Click += new System.EventHandler(this.menuHelpAbout_Click);
			// 
			// toolStrip1
			// 
			this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton1,
            this.toolStripButton2,
            this.toolStripButton3,
            this.toolStripSeparator1,
            this.toolStripButton4,
            this.toolStripButton5,
            this.toolStripButton6,
            this.toolStripButton7});
			this.toolStrip1.Location = new System.Drawing.Point(0, 24);
			this.toolStrip1.Name = "toolStrip1";
			this.toolStrip1.Size = new System.Drawing.Size(792, 25);
			this.toolStrip1.TabIndex = 1;
			this.toolStrip1.Text = "toolStrip1";
			this.toolStrip1.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.toolStrip1_ItemClicked);
			// 
			// toolStripButton1
			// 
			this.toolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton1.Image")));
			this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton1.Name = "toolStripButton1";
			this.toolStripButton1.Size = new System.Drawing.Size(23, 22);
			this.toolStripButton1.Text = "New";
			// 
			// toolStripButton2
			// 
			this.toolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButton2.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton2.Image")));
			this.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton2.Name = "toolStripButton2";
			this.toolStripButton2.Size = new System.Drawing.Size(23, 22);
			this.toolStripButton2.Text = "Reply";
			// 
			// toolStripButton3
			// 
			this.toolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButton3.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton3.Image")));
			this.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton3.Name = "toolStripButton3";
			this.toolStripButton3.Size = new System.Drawing.Size(23, 22);
			this.toolStripButton3.Text = "Forward";
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripButton4
			// 
			this.toolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButton4.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton4.Image")));
			this.toolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton4.Name = "toolStripButton4";
			this.toolStripButton4.Size = new System.Drawing.Size(23, 22);
			this.toolStripButton4.Text = "Send and Receive";
			// 
			// toolStripButton5
			// 
			this.toolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButton5.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton5.Image")));
			this.toolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton5.Name = "toolStripButton5";
			this.toolStripButton5.Size = new System.Drawing.Size(23, 22);
			this.toolStripButton5.Text = "Receive";
			// 
			// toolStripButton6
			// 
			this.toolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButton6.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton6.Image")));
			this.toolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton6.Name = "toolStripButton6";
			this.toolStripButton6.Size = new System.Drawing.Size(23, 22);
			this.toolStripButton6.Text = "Send";
			// 
			// toolStripButton7
			// 
			this.toolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButton7.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton7.Image")));
			this.toolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton7.Name = "toolStripButton7";
			this.toolStripButton7.Size = new System.Drawing.Size(23, 22);
			this.toolStripButton7.Text = "Address Book";
			// 
			// statusStrip1
			// 
			this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel1});
			this.statusStrip1.Location = new System.Drawing.Point(0, 544);
			this.statusStrip1.Name = "statusStrip1";
			this.statusStrip1.Size = new System.Drawing.Size(792, 22);
			this.statusStrip1.TabIndex = 3;
			this.statusStrip1.Text = "statusStrip1";
			// 
			// toolStripStatusLabel1
			// 
			this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
			this.toolStripStatusLabel1.Size = new System.Drawing.Size(38, 17);
			this.toolStripStatusLabel1.Text = "Status";
			// 
			// splitContainer1
			// 
			this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
			this.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.splitContainer1.Location = new System.Drawing.Point(1, 50);
			this.splitContainer1.Name = "splitContainer1";
			// 
			// splitContainer1.Panel1
			// 
			this.splitContainer1.Panel1.Controls.Add(this.treeView1);
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
			this.splitContainer1.Size = new System.Drawing.Size(790, 492);
			this.splitContainer1.SplitterDistance = 179;
			this.splitContainer1.SplitterWidth = 2;
			this.splitContainer1.TabIndex = 2;
			// 
			// treeView1
			// 
			this.treeView1.AllowDrop = true;
			this.treeView1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.treeView1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.treeView1.HideSelection = false;
			this.treeView1.ImageIndex = 6;
			this.treeView1.ImageList = this.imageTreeView;
			this.treeView1.Location = new System.Drawing.Point(0, 0);
			this.treeView1.Name = "treeView1";
			this.treeView1.SelectedImageIndex = 7;
			this.treeView1.Size = new System.Drawing.Size(175, 488);
			this.treeView1.TabIndex = 0;
			this.treeView1.AfterCollapse += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterCollapse);
			this.treeView1.DragLeave += new System.EventHandler(this.treeView1_DragLeave);
			this.treeView1.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.treeView1_AfterLabelEdit);
			this.treeView1.DragDrop += new System.Windows.Forms.DragEventHandler(this.treeView1_DragDrop);
			this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
			this.treeView1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseDown);
			this.treeView1.KeyDown += new System.Windows.Forms.KeyEventHandler(this.treeView1_KeyDown);
			this.treeView1.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterExpand);
			this.treeView1.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.treeView1_ItemDrag);
			this.treeView1.DragOver += new System.Windows.Forms.DragEventHandler(this.treeView1_DragOver);
			// 
			// imageTreeView
			// 
			this.imageTreeView.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageTreeView.ImageStream")));
			this.imageTreeView.TransparentColor = System.Drawing.Color.Transparent;
			this.imageTreeView.Images.SetKeyName(0, "");
			this.imageTreeView.Images.SetKeyName(1, "");
			this.imageTreeView.Images.SetKeyName(2, "");
			this.imageTreeView.Images.SetKeyName(3, "");
			this.imageTreeView.Images.SetKeyName(4, "");
			this.imageTreeView.Images.SetKeyName(5, "");
			this.imageTreeView.Images.SetKeyName(6, "");
			this.imageTreeView.Images.SetKeyName(7, "");
			// 
			// splitContainer2
			// 
			this.splitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.splitContainer2.Location = new System.Drawing.Point(0, 0);
			this.splitContainer2.Name = "splitContainer2";
			this.splitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// splitContainer2.Panel1
			// 
			this.splitContainer2.Panel1.Controls.Add(this.listViewMessage);
			// 
			// splitContainer2.Panel2
			// 
			this.splitContainer2.Panel2.Controls.Add(this.listViewPartMessage);
			this.splitContainer2.Panel2.Controls.Add(this.richDisplayText);
			this.splitContainer2.Panel2.Controls.Add(this.labelHeader2);
			this.splitContainer2.Panel2.Controls.Add(this.labelHeader1);
			this.splitContainer2.Size = new System.Drawing.Size(609, 492);
			this.splitContainer2.SplitterDistance = 120;
			this.splitContainer2.SplitterWidth = 2;
			this.splitContainer2.TabIndex = 0;
			// 
			// listViewMessage
			// 
			this.listViewMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.listViewMessage.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listViewMessage.FullRowSelect = true;
			this.listViewMessage.HideSelection = false;
			this.listViewMessage.Location = new System.Drawing.Point(0, 0);
			this.listViewMessage.Name = "listViewMessage";
			this.listViewMessage.Size = new System.Drawing.Size(605, 116);
			this.listViewMessage.SmallImageList = this.imageListViewMessage;
			this.listViewMessage.TabIndex = 0;
			this.listViewMessage.UseCompatibleStateImageBehavior = false;
			this.listViewMessage.View = System.Windows.Forms.View.Details;
			this.listViewMessage.SelectedIndexChanged += new System.EventHandler(this.listViewMessage_SelectedIndexChanged);
			this.listViewMessage.DoubleClick += new System.EventHandler(this.listViewMessage_DoubleClick);
			this.listViewMessage.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listViewMessage_ColumnClick);
			this.listViewMessage.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewMessage_KeyDown);
			this.listViewMessage.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.listViewMessage_ItemDrag);
			// 
			// imageListViewMessage
			// 
			this.imageListViewMessage.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListViewMessage.ImageStream")));
			this.imageListViewMessage.TransparentColor = System.Drawing.Color.Transparent;
			this.imageListViewMessage.Images.SetKeyName(0, "");
			// 
			// listViewPartMessage
			// 
			this.listViewPartMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.listViewPartMessage.BackColor = System.Drawing.SystemColors.Control;
			this.listViewPartMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.listViewPartMessage.HideSelection = false;
			this.listViewPartMessage.Location = new System.Drawing.Point(3, 331);
			this.listViewPartMessage.Name = "listViewPartMessage";
			this.listViewPartMessage.Size = new System.Drawing.Size(601, 34);
			this.listViewPartMessage.SmallImageList = this.imageListPartMessage;
			this.listViewPartMessage.TabIndex = 3;
			this.listViewPartMessage.UseCompatibleStateImageBehavior = false;
			this.listViewPartMessage.View = System.Windows.Forms.View.List;
			this.listViewPartMessage.SelectedIndexChanged += new System.EventHandler(this.listViewPartMessage_SelectedIndexChanged);
			this.listViewPartMessage.DoubleClick += new System.EventHandler(this.listViewPartMessage_DoubleClick);
			this.listViewPartMessage.Leave += new System.EventHandler(this.listViewPartMessage_Leave);
			this.listViewPartMessage.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewPartMessage_KeyDown);
			// 
			// imageListPartMessage
			// 
			this.imageListPartMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.imageListPartMessage.ImageSize = new System.Drawing.Size(16, 16);
			this.imageListPartMessage.TransparentColor = System.Drawing.Color.Transparent;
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
			this.richDisplayText.Size = new System.Drawing.Size(605, 289);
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
			this.labelHeader2.Size = new System.Drawing.Size(598, 12);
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
			this.labelHeader1.Size = new System.Drawing.Size(598, 12);
			this.labelHeader1.TabIndex = 0;
			this.labelHeader1.Text = "Sender:          To:";
			this.labelHeader1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.labelHeader1.UseMnemonic = false;
			// 
			// FormMain
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.ClientSize = new System.Drawing.Size(792, 566);
			this.Controls.Add(this.splitContainer1);
			this.Controls.Add(this.statusStrip1);
			this.Controls.Add(this.toolStrip1);
			this.Controls.Add(this.menuStrip1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.KeyPreview = true;
			this.MainMenuStrip = this.menuStrip1;
			this.Name = "FormMain";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Mail Manager";
			this.Load += new System.EventHandler(this.FormMain_Load);
			this.Activated += new System.EventHandler(this.FormMain_Activated);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormMain_FormClosing);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FormMain_KeyDown);
			this.menuStrip1.ResumeLayout(false);
			this.menuStrip1.PerformLayout();
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			this.statusStrip1.ResumeLayout(false);
			this.statusStrip1.PerformLayout();
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.ResumeLayout(false);
			this.splitContainer2.Panel1.ResumeLayout(false);
			this.splitContainer2.Panel2.ResumeLayout(false);
			this.splitContainer2.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// POP接続オブジェクト。
		/// </summary>
		private AwPopLE _pop = new AwPopLE();
		/// <summary>
		/// SMTP接続オブジェクト。
		/// </summary>
		private AwSmtpLE _smtp = new AwSmtpLE();

		/// <summary>
		/// treeView1 のコンテキストメニュー。
		/// </summary>
		private ContextMenuStrip _cmenuTreeView = new ContextMenuStrip();
		/// <summary>
		/// メール一覧と本文のコンテキストメニュー。
		/// </summary>
		private ContextMenuStrip _cmenuMessage = new ContextMenuStrip();
		/// <summary>
		/// 添付ファイル一覧のコンテキストメニュー。
		/// </summary>
		private ContextMenuStrip _cmenuAttachmentListView = new ContextMenuStrip();

		/// <summary>
		/// 現在選択されているノードのID。
		/// </summary>
		private Guid _currentNodeId = Guid.Empty;
		/// <summary>
		/// 現在表示しているメールデータのID。
		/// </summary>
		private Guid _currentMessageDataId = Guid.Empty;
		/// <summary>
		/// エラーメッセージを表示するか？
		/// </summary>
		private bool _showErrMsg = true;

		/// <summary>
		/// ドラッグ中にマウスが乗っているノード。
		/// </summary>
		private TreeNode _currentDragOverNode;
		/// <summary>
		/// ドラッグ中のノードに入った時刻。
		/// </summary>
		private long _currentNodeEnterTicks;

		#region 共通クラス

		/// <summary>
		/// treeView1ノードのTagオブジェクト用データクラス。
		/// </summary>
		private class TreeNodeTag
		{
			/// <summary>
			/// ノードID。
			/// </summary>
			public Guid NodeId;

			/// <summary>
			/// ノード名。空("")はシステムフォルダ以外を意味する。
			/// </summary>
			public string NodeName = "";

			/// <summary>
			/// ノードテキスト。表示テキストを格納する。
			/// </summary>
			public string NodeText = "";

			/// <summary>
			/// ノード展開状態。
			/// </summary>
			public bool NodeExpanded;
		}

		/// <summary>
		/// listViewMessage項目のTagオブジェクト用データクラス。
		/// </summary>
		private class MessageListViewItemTag
		{
			/// <summary>
			/// メールデータID。
			/// </summary>
			public Guid MessageDataId;

			/// <summary>
			/// 開封状態。
			/// </summary>
			public bool MessageOpend;

			/// <summary>
			/// 編集状態。
			/// </summary>
			public bool MessageEditable;

			/// <summary>
			/// メールを保持しているノードのID。
			/// </summary>
			public Guid MessageNodeId;
		}

		/// <summary>
		/// マスターXMLのノード及び属性名。
		/// </summary>
		private class NodeAttributeName
		{
			/// <summary>
			/// ノードID。
			/// </summary>
			public const string NodeId = "NodeId";

			/// <summary>
			/// ノード名。
			/// </summary>
			public const string NodeName = "NodeName";

			/// <summary>
			/// ノードテキスト。
			/// </summary>
			public const string NodeText = "NodeText";

			/// <summary>
			/// ノード展開状態。
			/// </summary>
			public const string NodeExpanded = "NodeExpanded";
		}

		/// <summary>
		/// システムノード名。
		/// </summary>
		private class NodeName
		{
			/// <summary>
			/// 最上位フォルダ。
			/// </summary>
			public const string Root = "Root";

			/// <summary>
			/// 受信箱。
			/// </summary>
			public const string Receive = "Receive";

			/// <summary>
			/// 送信箱。
			/// </summary>
			public const string Send = "Send";

			/// <summary>
			/// 送信済箱。
			/// </summary>
			public const string Sent = "Sent";

			/// <summary>
			/// 下書箱。
			/// </summary>
			public const string Draft = "Draft";

			/// <summary>
			/// ごみ箱。
			/// </summary>
			public const string Trash = "Trash";
		}

		/// <summary>
		/// システムノード表示名。
		/// </summary>
		private class NodeText
		{
			/// <summary>
			/// 最上位フォルダ。
			/// </summary>
			public const string Root = "Mail Box";

			/// <summary>
			/// 受信箱。
			/// </summary>
			public const string Receive = "Receive";

			/// <summary>
			/// 送信箱。
			/// </summary>
			public const string Send = "Send";

			/// <summary>
			/// 送信済箱。
			/// </summary>
			public const string Sent = "Sent";

			/// <summary>
			/// 下書箱。
			/// </summary>
			public const string Draft = "Draft";

			/// <summary>
			/// ごみ箱。
			/// </summary>
			public const string Trash = "Trash Box";
		}

		#endregion

		#region デリゲート

		/// <summary>
		/// Signatures used to re-enter methods on the UI thread through Control.Invoke when worker
		/// threads call them. Each delegate matches the parameter list of the method it wraps.
		/// </summary>
		private delegate void d_displayCurrentMessage();
		private delegate void d_insertMessageListViewItem(ListViewItem lvi);
		/// <summary>
		/// d_receiveMessage and d_sendMessage run receiveMessage_Thread and sendMessage_Thread on
		/// the thread pool through BeginInvoke, paired with the callbacks that clear the busy
		/// flags.
		/// </summary>
		private delegate void d_receiveMessage();
		private delegate void d_sendMessage();
		private delegate void d_setStatusBarText(string text);
		private delegate void d_setupMessageListView(bool selectedItemsRestore);
		private delegate void d_setupMessageListViewSelectedIndex(int selectedIndex);

		#endregion

		#region インターフェイス メソッド

		/// <summary>
		/// 送受信モードである。
		/// </summary>
		private bool _isSendReceiveMode;

		/// <summary>
		/// 送信中か？
		/// </summary>
		private bool _isSending;

		/// <summary>
		/// 受信中か？
		/// </summary>
		private bool _isReceiving;

		/// <summary>
		/// 送信待ち。
		/// </summary>
		private bool _isSendWaiting;

		/// <summary>
		/// 受信待ち。
		/// </summary>
		private bool _isReceiveWaiting;

		/// <summary>
		/// 送受信がキャンセルされる。
		/// </summary>
		private bool _breakRequested;

		/// <summary>
		/// 新しく受信した件数。
		/// </summary>
		private int _newReceivedCount;

		/// <summary>
		/// 新しいデータファイルを作成する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private bool createNewDataFile(string fileName)
		{
			// Creates an empty database and then the schema: a version stamp table, a one-row tree
			// XML table, header (md1tbl) and body/part (md2tbl) tables keyed by the same Guid, a
			// received-UIDL table, an address table and a signature table. Each recorded step
			// result goes into isOk, and the method keeps going after a failure instead of
			// stopping.
			AwBoolCount isOk = new AwBoolCount();
			AwDao adao = new AwDao();
			AwDbData adb = new AwDbData(fileName);
			string sql;
			bool okay;

			// 空のデータベースを作成する
			okay = adao.CreateDatabase(fileName);

			// テーブルを作成する
			okay = adb.Open();
			isOk.AddValue(okay);

			//データ構造識別テーブルを作成する
			sql = "Create Table stmtbl (";
			// getDataFileEnabled accepts the file only if the first row of this table holds this
			// application's product name and AppValue.DataVersion, which are inserted further
			// down.
			sql += "stm_name LongText,";//構造を作成したアプリケーション名
			sql += "stm_dataver LongText)";//構造のバージョン
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			//TreeView情報テーブルを作成する
			sql = "Create Table trvtbl (";
			// Holds the whole folder tree as one XML string. The row is seeded with an empty
			// string below, so saveTreeView's UPDATE, which has no WHERE clause, always has
			// exactly that row to change.
			sql += "trv_xml LongText)";//xml
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			//メインデータテーブルを作成する
			sql = "Create Table md1tbl (";
			sql += "md1_id Guid,";//ID
			sql += "md1_from LongText,";//送信者
			sql += "md1_sender LongText,";//差出人
			sql += "md1_replyto LongText,";//返信先
			sql += "md1_to LongText,";//宛先
			sql += "md1_cc LongText,";//CC
			sql += "md1_bcc LongText,";//BCC
			sql += "md1_subject LongText,";//件名
			sql += "md1_messageid LongText,";//メッセージID
			sql += "md1_inreplyto LongText,";//返信メールのもと
			sql += "md1_references LongText,";//関連メールのリスト
			sql += "md1_date1 DateTime,";//送信日時
			sql += "md1_date2 DateTime,";//送達日時
			sql += "md1_date3 DateTime,";//受信日時
			sql += "md1_size Long,";//メールのサイズ
			sql += "md1_attachment Bit,";//添付ファイル有無
			sql += "md1_opened Bit,";//開封
			sql += "md1_permitedit Bit,";//編集許可
			sql += "md1_permitsend Bit,";//送信許可
			// Holds the NodeId of the folder the message is filed in; every folder view, move,
			// copy and delete keys on it.
			sql += "md1_nodeid Guid,";
			sql += "PRIMARY KEY (md1_id))";
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			//メインデータ第2テーブルを作成する
			sql = "Create Table md2tbl (";
			sql += "md2_id Guid,";//ID
			sql += "md2_text LongText,";//本文
			// md2_type, md2_filename, md2_encoding and md2_cacheid each hold a tab-separated list,
			// one entry per MIME part. displayCurrentMessage reads the four lists in parallel by
			// position.
			sql += "md2_type LongText,";//形式
			sql += "md2_filename LongText,";//添付ファイル名
			sql += "md2_encoding LongText,";//添付ファイル名のエンコーディング
			sql += "md2_cacheid LongText,";//添付ファイルキャッシュID
			sql += "PRIMARY KEY (md2_id))";
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			//UIDLテーブルを作成する
			sql = "Create Table uidtbl (";
			// Stores hashes of UIDLs already downloaded, not the raw UIDLs. receiveMessage_Thread
			// looks them up to skip messages it fetched before.
			sql += "uid_id LongText)";//UIDL ID
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			//アドレス帳テーブルを作成する
			sql = "Create Table adrtbl (";
			sql += "adr_id Guid,";//ID
			sql += "adr_name LongText,";//名前
			sql += "adr_email LongText,";//メールアドレス
			sql += "PRIMARY KEY (adr_id))";
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			//署名テーブルを作成する
			sql = "Create Table sgntbl (";
			sql += "sgn_id Guid,";//ID
			sql += "sgn_name LongText,";//署名名前
			sql += "sgn_body LongText,";//署名本文
			sql += "PRIMARY KEY (sgn_id))";
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			// データ構造識別情報を書き込む
			sql = "Insert Into stmtbl ";
			// The version stamp row that getDataFileEnabled checks at startup.
			sql += "Values ('" + System.Windows.Forms.Application.ProductName + "'";
			sql += ",'" + AppValue.DataVersion + "')";
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			// TreeView情報を書き込む
			sql = "Insert Into trvtbl Values ('')";
			// Empty tree XML fails to parse in setupTreeView, which then builds the default system
			// folders on first start.
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			// インデックスを作成する
			sql = "CREATE INDEX lst_index ON md1tbl ";
			sql += "(md1_messageid, md1_nodeid)";
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			sql = "CREATE INDEX lst_index ON uidtbl ";
			sql += "(uid_id)";
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			sql = "CREATE INDEX adr_index ON adrtbl ";
			sql += "(adr_name, adr_email)";
			okay = adb.Execute(sql, false);
			isOk.AddValue(okay);

			// 閉じる
			okay = adb.Close();
			isOk.AddValue(okay);

			// The result is true only when no recorded step returned false. For example, if one
			// index creation failed, FalseCount is 1 and the caller gets false, even though the
			// later steps still ran.
			if (isOk.FalseCount == 0)
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// データファイルのメイン構造を調べて、このアプリケーションで使って良いデータファイルなら True を返す。
		/// </summary>
		private bool getDataFileEnabled(string fileName)
		{
			// Returns true only when stmtbl exists, has at least one row, and that first row
			// matches both the product name and AppValue.DataVersion. Any exception, such as a
			// missing table or an unreadable file, leaves the result false.
			bool enabled = false;
			AwDbData adb = new AwDbData(fileName);
			DataTable dt = new DataTable();

			try
			{
				string sql = "SELECT * FROM stmtbl";
				adb.Open();
				adb.Fill(dt, sql, false);
				adb.Close();
				if (0 < dt.Rows.Count)
				{
					DataRow dr = dt.Rows[0];
					if (dr["stm_name"].ToString() == System.Windows.Forms.Application.ProductName
						&& dr["stm_dataver"].ToString() == AppValue.DataVersion)
					{
						enabled = true;
					}
				}
			}
			catch
			{
			}

			return enabled;
		}

		/// <summary>
		/// データファイルからTreeViewを読み込んで展開する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void setupTreeView()
		{
			// Rebuilds treeView1 from the XML stored in trvtbl, or from a fresh set of six system
			// folders when the XML cannot be read. setupTreeView_Sub2 then assigns icons and
			// publishes the system folder ids in AppSystemNodeId, and every later lookup of
			// Receive, Send, Sent or Trash depends on that step.
			TreeView tv = this.treeView1;
			tv.Nodes.Clear();

			// TreeView情報を読み込む
			AwDbData adb = new AwDbData(AppCommon.DataFileName);
			string sql = "SELECT trv_xml FROM trvtbl";
			adb.Open();
			object value = adb.ExecuteScalar(sql, false);
			adb.Close();
			// A null scalar, for example when trvtbl has no row, is treated like empty XML.
			string xml = "";
			if (value != null)
			{
				xml = value.ToString().Trim();
			}

			try
			{
				StringReader sr = new StringReader(xml);
				XmlTextReader xtr = new XmlTextReader(sr);
				// Disables external resolution, so a DOCTYPE in the stored XML cannot make the
				// reader fetch external resources.
				xtr.XmlResolver = null;
				setupTreeView_Sub1(tv.Nodes, xtr);
			}
			catch
			{
				// 読み込めなければシステムフォルダを作る
				TreeNode[] treenodes = new TreeNode[6];
				// Reached for empty or malformed XML, or when an element lacks a parsable NodeId
				// or NodeExpanded attribute. The default folders get new random ids, so message
				// rows filed under earlier folder ids match none of them.
				TreeNodeTag[] tags = new TreeNodeTag[6];
				for (int i = 0; i < 6; i++)
				{
					treenodes[i] = new TreeNode();
					tags[i] = new TreeNodeTag();
					tags[i].NodeId = Guid.NewGuid();
					tags[i].NodeExpanded = false;
				}

				// Root becomes the top-level node, and the five other system folders become its
				// children.
				tags[0].NodeText = NodeText.Root;
				tags[0].NodeName = NodeName.Root;
				treenodes[0].Tag = tags[0];
				treenodes[0].Text = NodeText.Root;
				tv.Nodes.Add(treenodes[0]);

				tags[1].NodeText = NodeText.Receive;
				tags[1].NodeName = NodeName.Receive;
				treenodes[1].Tag = tags[1];
				treenodes[1].Text = NodeText.Receive;
				treenodes[0].Nodes.Add(treenodes[1]);

				tags[2].NodeText = NodeText.Send;
				tags[2].NodeName = NodeName.Send;
				treenodes[2].Tag = tags[2];
				treenodes[2].Text = NodeText.Send;
				treenodes[0].Nodes.Add(treenodes[2]);

				tags[3].NodeText = NodeText.Sent;
				tags[3].NodeName = NodeName.Sent;
				treenodes[3].Tag = tags[3];
				treenodes[3].Text = NodeText.Sent;
				treenodes[0].Nodes.Add(treenodes[3]);

				tags[4].NodeText = NodeText.Draft;
				tags[4].NodeName = NodeName.Draft;
				treenodes[4].Tag = tags[4];
				treenodes[4].Text = NodeText.Draft;
				treenodes[0].Nodes.Add(treenodes[4]);

				tags[5].NodeText = NodeText.Trash;
				tags[5].NodeName = NodeName.Trash;
				treenodes[5].Tag = tags[5];
				treenodes[5].Text = NodeText.Trash;
				treenodes[0].Nodes.Add(treenodes[5]);
			}

			// システムフォルダのアイコンとIDを設定する
			setupTreeView_Sub2(this.treeView1.Nodes);
		}

		/// <summary>
		/// XML からツリービュー ノードを作る。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void setupTreeView_Sub1(TreeNodeCollection tnc, XmlTextReader xtr)
		{
			// Recursive reader: each call adds every element at its level to tnc and returns at
			// the first EndElement, which closes the parent element, so XML nesting maps onto node
			// nesting. The declaration and whitespace written by saveTreeView are skipped, because
			// only Element and EndElement are handled.
			while (xtr.Read())
			{
				if (xtr.NodeType == XmlNodeType.Element)
				{
					TreeNode tn = new TreeNode();
					TreeNodeTag tag = new TreeNodeTag();
					// An element with no attributes yields a tag with a Guid.Empty id and empty
					// names.
					if (xtr.HasAttributes)
					{
						tag.NodeId = new Guid(xtr.GetAttribute(NodeAttributeName.NodeId));
						tag.NodeName = xtr.GetAttribute(NodeAttributeName.NodeName);
						tag.NodeText = xtr.GetAttribute(NodeAttributeName.NodeText);
						tag.NodeExpanded = bool.Parse(xtr.GetAttribute(NodeAttributeName.NodeExpanded));
					}
					tn.Text = tag.NodeText;
					tn.Tag = tag;
					tnc.Add(tn);

					// 子ノードを読み込む
					if (!xtr.IsEmptyElement)
					{
						// A self-closing element produces no EndElement, so recursing into it
						// would consume the parent's end tag; such elements are not recursed into.
						setupTreeView_Sub1(tn.Nodes, xtr);
					}
					// Expanding here raises treeView1_AfterExpand, which sets the flag again and
					// writes the tree to the data file.
					if (tag.NodeExpanded)
					{
						tn.Expand();
					}
				}
				else if (xtr.NodeType == XmlNodeType.EndElement)
				{
					return;
				}
			}
		}

		/// <summary>
		/// システムフォルダのアイコンを設定し、IDを記憶する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void setupTreeView_Sub2(TreeNodeCollection tnc)
		{
			// Walks the tree depth first, children before their parent. For each node whose
			// NodeName is a system name, it sets the icon index and stores the id in the matching
			// AppSystemNodeId field. User folders, with an empty NodeName, match no case and keep
			// the tree's default images. If a system name occurred twice, the last node visited
			// would win.
			if (tnc == null)
			{
				return;
			}

			for (int i = 0; i < tnc.Count; i++)
			{
				if (0 < tnc[i].Nodes.Count)
				{
					setupTreeView_Sub2(tnc[i].Nodes);
				}

				TreeNodeTag tag = (TreeNodeTag)tnc[i].Tag;
				switch (tag.NodeName)
				{
					case NodeName.Root:
						tnc[i].ImageIndex = 0;
						tnc[i].SelectedImageIndex = 0;
						AppSystemNodeId.Root = tag.NodeId;
						break;
					case NodeName.Receive:
						tnc[i].ImageIndex = 1;
						tnc[i].SelectedImageIndex = 1;
						AppSystemNodeId.Receive = tag.NodeId;
						break;
					case NodeName.Send:
						tnc[i].ImageIndex = 2;
						tnc[i].SelectedImageIndex = 2;
						AppSystemNodeId.Send = tag.NodeId;
						break;
					case NodeName.Sent:
						tnc[i].ImageIndex = 3;
						tnc[i].SelectedImageIndex = 3;
						AppSystemNodeId.Sent = tag.NodeId;
						break;
					case NodeName.Draft:
						tnc[i].ImageIndex = 4;
						tnc[i].SelectedImageIndex = 4;
						AppSystemNodeId.Draft = tag.NodeId;
						break;
					case NodeName.Trash:
						tnc[i].ImageIndex = 5;
						tnc[i].SelectedImageIndex = 5;
						AppSystemNodeId.Trash = tag.NodeId;
						break;
				}
			}
		}

		/// <summary>
		/// TreeView をデータファイルに保存する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void saveTreeView()
		{
			// Serializes the whole tree to indented XML, writing one Node element per folder with
			// its id, system name, display text and expansion flag as attributes. The result
			// overwrites the single trvtbl row.
			TreeView tv = this.treeView1;
			StringWriter sw = new StringWriter();
			XmlTextWriter xtw = new XmlTextWriter(sw);
			xtw.Formatting = System.Xml.Formatting.Indented;
			xtw.WriteStartDocument();
			saveTreeView_Sub(tv.Nodes, xtw);
			xtw.Close();
			string xml = sw.ToString();

			// データファイルに書き込む
			AwDbData adb = new AwDbData(AppCommon.DataFileName);
			// Single quotes are doubled, so a folder name containing an apostrophe stays inside
			// the SQL string literal.
			string sql = "UPDATE trvtbl SET trv_xml = '" + xml.Replace("'", "''") + "'";
			adb.Open();
			adb.Execute(sql, false);
			adb.Close();
		}

		/// <summary>
		/// ツリービュー ノードを XML に書き出す。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void saveTreeView_Sub(TreeNodeCollection tnc, XmlTextWriter xtw)
		{
			// Writes elements in the same parent-child shape that setupTreeView_Sub1 reads back. A
			// node without a Tag is written as a Node element with no attributes.
			if (tnc == null)
			{
				return;
			}

			for (int i = 0; i < tnc.Count; i++)
			{
				xtw.WriteStartElement("Node");
				if (tnc[i].Tag != null)
				{
					TreeNodeTag tag = (TreeNodeTag)tnc[i].Tag;
					xtw.WriteAttributeString(NodeAttributeName.NodeId, tag.NodeId.ToString());
					xtw.WriteAttributeString(NodeAttributeName.NodeName, tag.NodeName);
					xtw.WriteAttributeString(NodeAttributeName.NodeText, tag.NodeText);
					xtw.WriteAttributeString(NodeAttributeName.NodeExpanded, tag.NodeExpanded.ToString());
				}
				if (0 < tnc[i].Nodes.Count)
				{
					saveTreeView_Sub(tnc[i].Nodes, xtw);
				}
				xtw.WriteEndElement();
			}
		}

		/// <summary>
		/// 指定されたコレクションに新しいフォルダを追加する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void addNode(TreeNodeCollection tnc)
		{
			// Adds a user folder (empty NodeName) with a fresh id and a name unique among its new
			// siblings. Adding repeatedly at the same level gives Folder, then Folder-2, then
			// Folder-3.
			TreeNodeTag tag = new TreeNodeTag();
			tag.NodeId = Guid.NewGuid();
			tag.NodeName = "";
			tag.NodeText = getNodeUniqueText(tnc, "Folder");
			tag.NodeExpanded = false;

			TreeNode tn = new TreeNode();
			tn.Tag = tag;
			tn.Text = tag.NodeText;
			tnc.Add(tn);

			// 親ノードを展開する
			if (0 < tnc.Count && tnc[0].Parent != null)
			{
				// tnc[0].Parent owns the collection. At the top level it is null, so nothing is
				// expanded there.
				tnc[0].Parent.Expand();
			}
		}

		/// <summary>
		/// 指定されたフォルダを削除する。ごみ箱の外ならごみ箱へ移動する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void deleteNode(TreeNode tn)
		{
			// System folders are recognized by a non-empty NodeName and are never deleted.
			TreeNodeTag tag = (TreeNodeTag)tn.Tag;
			string message;
			if (tag.NodeName != "")
			{
				message = "Cannot delete the System Folder.    ";
				System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.OK
					, System.Windows.Forms.MessageBoxIcon.Asterisk);
				return;
			}

			// A folder already inside Trash is purged: its messages and those of all its
			// subfolders are deleted for good, the tables are written back, and the node is
			// removed. Any other folder is moved under Trash instead.
			TreeNode ndTrash = this.getNode(
				this.treeView1.Nodes, AppSystemNodeId.Trash);

			// ごみ箱の中なら完全に削除する
			if (this.getNodeRelationEnabled(ndTrash, tn))
			{
				message = "Is deleted completely. Are you all right?    ";
				DialogResult result =
					System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.YesNo
					, System.Windows.Forms.MessageBoxIcon.Asterisk
					, System.Windows.Forms.MessageBoxDefaultButton.Button2);
				if (result == DialogResult.No)
				{
					return;
				}
				// With update false, deleteMessagesInNode only marks rows deleted in memory; the
				// two Update calls then commit both tables together.
				this.deleteMessagesInNode(tn, true, false);
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
				tn.Remove();
				return;
			}

			// ごみ箱へ移動する
			if (ndTrash != null)
			{
				// TreeNode.Clone copies the Tag reference, so the moved node keeps its NodeId and
				// its messages follow it into Trash without any database change. Only the display
				// name is made unique among Trash's children.
				TreeNode cloneTreeNode = (TreeNode)tn.Clone();
				TreeNodeTag cloneTag = (TreeNodeTag)cloneTreeNode.Tag;
				cloneTag.NodeText = this.getNodeUniqueText(ndTrash.Nodes, tn.Text);
				cloneTreeNode.Text = cloneTag.NodeText;
				cloneTreeNode.Tag = cloneTag;
				ndTrash.Nodes.Add(cloneTreeNode);
				tn.Remove();
			}
		}

		/// <summary>
		/// TreeView を検索して、指定されたIDのノードを返す。見つからなければnullを返す。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private TreeNode getNode(TreeNodeCollection tnc, Guid nodeId)
		{
			// Depth-first search that checks a node's descendants before the node itself and stops
			// at the first match. It returns null for a null collection or when no tag carries the
			// id. Every node searched must carry a TreeNodeTag, or the cast throws.
			if (tnc == null)
			{
				return null;
			}

			TreeNode treenode = null;

			for (int i = 0; i < tnc.Count; i++)
			{
				if (0 < tnc[i].Nodes.Count)
				{
					treenode = getNode(tnc[i].Nodes, nodeId);
				}
				if (treenode != null)
				{
					break;
				}

				// Tag読み出し
				TreeNodeTag tag = (TreeNodeTag)tnc[i].Tag;

				// 比較する
				if (tag.NodeId == nodeId)
				{
					treenode = tnc[i];
					break;
				}
			}

			return treenode;
		}

		/// <summary>
		/// ツリービュー ノードが属しているコレクションを取得する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private TreeNodeCollection getNodeBelongCollection(TreeNode tn)
		{
			// Top-level nodes have no Parent, so their siblings are the TreeView's own Nodes
			// collection. tn must already be attached to a TreeView.
			TreeNodeCollection tnc;
			if (tn.Parent == null)
			{
				tnc = tn.TreeView.Nodes;
			}
			else
			{
				tnc = tn.Parent.Nodes;
			}

			return tnc;
		}

		/// <summary>
		/// TreeView を検索して、指定されたツリービュー ノードが属性に従い展開する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void setupNodeExpanded(TreeNodeCollection tnc)
		{
			// Re-applies the saved expansion flags at every level after sortNode has cleared and
			// re-added nodes. It only expands and never collapses.
			if (tnc == null)
			{
				return;
			}

			for (int i = 0; i < tnc.Count; i++)
			{
				if (0 < tnc[i].Nodes.Count)
				{
					setupNodeExpanded(tnc[i].Nodes);
				}

				// Tag読み出し
				TreeNodeTag tag = (TreeNodeTag)tnc[i].Tag;

				if (tag.NodeExpanded)
				{
					tnc[i].Expand();
				}
			}
		}

		/// <summary>
		/// TreeView のノードを名前順に並び変える。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void sortNode(TreeNodeCollection tnc, bool underLayer)
		{
			// Sorts one sibling collection, and every level beneath it first when underLayer is
			// true, by a key built from each tag. System folders get a tab and a fixed digit
			// before their text, Root 0 through Trash 5, so among themselves they keep that order;
			// user folders sort by text alone.
			if (tnc == null)
			{
				return;
			}

			int i;
			string sortr;
			TreeNodeTag tag;

			// キーを作る
			string[] sortKeys = new string[tnc.Count];
			TreeNode[] treenodes = new TreeNode[tnc.Count];
			for (i = 0; i < tnc.Count; i++)
			{
				if (underLayer)
				{
					if (0 < tnc[i].Nodes.Count)
					{
						sortNode(tnc[i].Nodes, true);
					}
				}

				// Tag読み出し
				tag = (TreeNodeTag)tnc[i].Tag;

				sortr = "";
				switch (tag.NodeName)
				{
					case NodeName.Root:
						sortr = "\t0";
						break;
					case NodeName.Receive:
						sortr = "\t1";
						break;
					case NodeName.Send:
						sortr = "\t2";
						break;
					case NodeName.Sent:
						sortr = "\t3";
						break;
					case NodeName.Draft:
						sortr = "\t4";
						break;
					case NodeName.Trash:
						sortr = "\t5";
						break;
				}
				sortKeys[i] = sortr + tag.NodeText;
				treenodes[i] = tnc[i];
			}

			// 入れ替える
			Array.Sort(sortKeys, treenodes);
			// Array.Sort with two arrays reorders treenodes in step with sortKeys. The collection
			// is then cleared and refilled in that order, and callers follow with
			// setupNodeExpanded to restore expansion.
			tnc.Clear();
			for (int k = 0; k < treenodes.Length; k++)
			{
				tnc.Add(treenodes[k]);
			}
		}

		/// <summary>
		/// TreeView のノードのIDを新しい値に作り直す。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void renewNodeId(TreeNode tn, bool underLayer)
		{
			// Gives tn, and all its descendants when underLayer is true, brand-new TreeNodeTag
			// objects with fresh ids, copying name, text and expansion flag. New objects are
			// needed for clones: Clone shares Tag references, so editing a tag in place would also
			// change the original node's id.
			if (tn == null)
			{
				return;
			}

			int i;

			if (underLayer)
			{
				if (0 < tn.Nodes.Count)
				{
					for (i = 0; i < tn.Nodes.Count; i++)
					{
						renewNodeId(tn.Nodes[i], true);
					}
				}
			}

			// 暫定ノード情報取得
			TreeNodeTag tag1;
			tag1 = (TreeNodeTag)tn.Tag;

			// 新しいノード情報作成
			TreeNodeTag tag2 = new TreeNodeTag();
			tag2.NodeId = Guid.NewGuid();
			tag2.NodeName = tag1.NodeName;
			tag2.NodeText = tag1.NodeText;
			tag2.NodeExpanded = tag1.NodeExpanded;

			// Tag書き込み
			tn.Tag = tag2;
		}

		/// <summary>
		/// TreeView のノードを検索して、指定されたノード名の数を返す。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private int getNodeCount(TreeNodeCollection tnc, string nodeText)
		{
			// Counts only the direct children of tnc whose display text equals nodeText exactly,
			// using a case-sensitive comparison.
			if (tnc == null || nodeText == null)
			{
				return 0;
			}

			int i;
			int count = 0;
			for (i = 0; i < tnc.Count; i++)
			{
				if (tnc[i].Text == nodeText)
				{
					count++;
				}
			}

			return count;
		}

		/// <summary>
		/// TreeView のノードを検索して、指定されたノード名と競合しない名前を返す。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private string getNodeUniqueText(TreeNodeCollection tnc, string baseText)
		{
			// Tries baseText, then baseText-2, baseText-3 and so on, until no direct child has
			// that text. Example: with children Folder and Folder-2, it checks Folder (1 hit),
			// then Folder-2 (1 hit), then Folder-3 (0 hits) and returns Folder-3.
			if (tnc == null)
			{
				return "";
			}

			string treeNodeText = baseText;
			int i = 2;

			int count;
			do
			{
				count = getNodeCount(tnc, treeNodeText);
				if (0 < count)
				{
					treeNodeText = baseText + "-" + i;
					i++;
				}
			} while (0 < count);

			return treeNodeText;
		}
		
		/// <summary>
		/// childNode が parentNode の配下にあるかどうかを判定する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private bool getNodeRelationEnabled(TreeNode parentNode, TreeNode childNode)
		{
			// Returns true only when parentNode is a strict ancestor of childNode, found by
			// walking Parent links up to the top. A node is not its own ancestor, so equal
			// arguments return false. A null parentNode also returns false, because the walk stops
			// at a non-null top-level node.
			bool enabled = false;

			TreeNode parent = childNode;
			if (parentNode == childNode)
			{
				// 同一に付き不許可
				return enabled;
			}
			while (parent != null)
			{
				if (parent.Parent == null)
				{
					break;
				}

				parent = parent.Parent;

				if (parent == parentNode)
				{
					break;
				}
			}
			if (parent == parentNode)
			{
				enabled = true;
			}

			return enabled;
		}

		/// <summary>
		/// listViewMessage コントロールの中身を更新する。
		/// </summary>
		//インターフェイス メソッド
		private void setupMessageListView(bool restoreSelectedItems)
		{
			// Also called from worker threads, so it re-invokes itself on the UI thread and
			// returns.
			if (this.InvokeRequired)
			{
				d_setupMessageListView d =
					new d_setupMessageListView(setupMessageListView);
				this.Invoke(d, new object[] { restoreSelectedItems });
				return;
			}

			// 再現のために値を記憶する
			this.listViewMessage.BeginUpdate();

			// With restoreSelectedItems true, the ids of the selected items and of the focused
			// item are kept so the same messages can be reselected after the rebuild. Matching is
			// by MessageDataId because the ListViewItems are recreated.
			Guid[] srcItemsId = new Guid[this.listViewMessage.SelectedItems.Count];
			Guid focusedItemId = Guid.Empty;
			if (restoreSelectedItems)
			{
				for (int j = 0; j < listViewMessage.SelectedItems.Count; j++)
				{
					MessageListViewItemTag tag1 = new MessageListViewItemTag();
					tag1 = (MessageListViewItemTag)this.listViewMessage.SelectedItems[j].Tag;
					srcItemsId[j] = tag1.MessageDataId;
					if (this.listViewMessage.SelectedItems[j].Focused)
					{
						focusedItemId = tag1.MessageDataId;
					}
				}
			}

			// フォルダ内のリストを作る
			TreeNodeTag tag;
			// Requires a selected folder. The filter stays on the shared AppCommon.DvMd1 after
			// this call, and that view's newest-received-first sort sets the list order.
			tag = (TreeNodeTag)this.treeView1.SelectedNode.Tag;
			AppCommon.DvMd1.RowFilter = "md1_nodeid = '" + tag.NodeId.ToString() + "'";//'nnn'

			// 作り直し
			this.listViewMessage.Items.Clear();

			// リストに加える
			for (int j = 0; j < AppCommon.DvMd1.Count; j++)
			{
				// Rows added by receive, move or copy appear here as soon as they are in the
				// in-memory table with this folder's id, even before they are committed.
				ListViewItem listViewItem = this.getMessageListViewItem(AppCommon.DvMd1[j].Row);
				this.listViewMessage.Items.Add(listViewItem);
			}

			if (restoreSelectedItems)
			{
				for (int loop1 = 0; loop1 < listViewMessage.Items.Count; loop1++)
				{
					MessageListViewItemTag tag1 = new MessageListViewItemTag();
					tag1 = (MessageListViewItemTag)listViewMessage.Items[loop1].Tag;
					for (int j = 0; j < srcItemsId.Length; j++)
					{
						if (srcItemsId[j] == tag1.MessageDataId)
						{
							listViewMessage.Items[loop1].Selected = true;
							break;
						}
					}
					// focusedItemId is captured from SelectedItems, so focus is restored only for
					// a focused item that was also selected.
					if (focusedItemId == tag1.MessageDataId)
					{
						this.listViewMessage.Items[loop1].Focused = true;
					}
				}
			}
			this.listViewMessage.EndUpdate();
		}

		/// <summary>
		/// listViewMessage コントロールの選択位置を指示されたインデックスに設定する。
		/// </summary>
		//インターフェイス メソッド
		private void setupMessageListViewSelectedIndex(int selectedIndex)
		{
			// Selects and focuses one item, clamping an index past the end to the last item: with
			// 5 items, index 7 selects item 4. A negative index selects nothing new, but an
			// existing selection is still scrolled into view. Existing selections are not cleared,
			// so callers use this right after setupMessageListView(false) rebuilds the list.
			if (this.InvokeRequired)
			{
				d_setupMessageListViewSelectedIndex d =
					new d_setupMessageListViewSelectedIndex(
					setupMessageListViewSelectedIndex);
				this.Invoke(d, new object[] { selectedIndex });
				return;
			}

			ListView targetListView = listViewMessage;
			if (0 < targetListView.Items.Count)
			{
				targetListView.BeginUpdate();
				if (0 <= selectedIndex)
				{
					if (selectedIndex < targetListView.Items.Count)
					{
						targetListView.Items[selectedIndex].Selected = true;
						targetListView.Items[selectedIndex].Focused = true;
					}
					else
					{
						targetListView.Items[targetListView.Items.Count - 1].Selected = true;
						targetListView.Items[targetListView.Items.Count - 1].Focused = true;
					}
				}
				if (0 < targetListView.SelectedIndices.Count)
				{
					targetListView.EnsureVisible(targetListView.SelectedIndices[0]);
				}
				targetListView.EndUpdate();
			}
		}

		/// <summary>
		/// listViewMessage コントロールの先頭に項目を挿入する。
		/// </summary>
		//インターフェイス メソッド
		private void insertMessageListViewItem(ListViewItem lvi)
		{
			// Prepends rather than appends, matching DvMd1's newest-first sort.
			// receiveMessage_Thread uses it to show each new message without rebuilding the list.
			if (this.InvokeRequired)
			{
				d_insertMessageListViewItem d =
					new d_insertMessageListViewItem(insertMessageListViewItem);
				this.Invoke(d, new object[] { lvi });
				return;
			}

			this.listViewMessage.Items.Insert(0, lvi);
		}

		/// <summary>
		/// データベースからListViewの項目を作る。
		/// </summary>
		//インターフェイス メソッド
		private ListViewItem getMessageListViewItem(DataRow dr)
		{
			// Builds eight column texts that line up with the columns added in FormMain_Load.
			// Index 0 stays null because column 0 only shows the attachment icon.
			string[] items = new string[8];
			// Line breaks inside header values become spaces, so each cell stays on one line.
			items[1] = dr["md1_subject"].ToString().Replace(CRLF, " ");
			if (items[1] == "")
			{
				items[1] = "-- No Subject --";
			}
			items[2] = dr["md1_from"].ToString().Replace(CRLF, " ");
			items[3] = dr["md1_to"].ToString().Replace(CRLF, " ");
			DateTime dt1 = Convert.ToDateTime(dr["md1_date1"]);
			// A date equal to AppCommon.MaxDate is shown blank. Both values are compared after
			// formatting with the general G pattern, so values that differ only below one second
			// count as equal.
			if (dt1.ToString("G") == AppCommon.MaxDate.ToString("G"))
			{
				items[4] = "";
			}
			else
			{
				items[4] = dt1.ToString("G");
			}
			DateTime dt2 = Convert.ToDateTime(dr["md1_date2"]);
			if (dt2.ToString("G") == AppCommon.MaxDate.ToString("G"))
			{
				items[5] = "";
			}
			else
			{
				items[5] = dt2.ToString("G");
			}
			DateTime dt3 = Convert.ToDateTime(dr["md1_date3"]);
			if (dt3.ToString("G") == AppCommon.MaxDate.ToString("G"))
			{
				items[6] = "";
			}
			else
			{
				items[6] = dt3.ToString("G");
			}
			// The custom #,### format groups digits and prints zero as an empty string: 12345
			// becomes 12,345, and 0 becomes blank.
			items[7] = int.Parse(dr["md1_size"].ToString()).ToString("#,###");

			ListViewItem listViewItem = new ListViewItem(items);
			MessageListViewItemTag tag1 = new MessageListViewItemTag();
			tag1.MessageDataId = (Guid)dr["md1_id"];
			tag1.MessageNodeId = (Guid)dr["md1_nodeid"];
			// The Bit columns are read through ToString and bool.Parse, which accepts the
			// True/False text that a boolean column value produces.
			tag1.MessageEditable = bool.Parse(dr["md1_permitedit"].ToString());
			tag1.MessageOpend = bool.Parse(dr["md1_opened"].ToString());
			listViewItem.Tag = tag1;

			if (bool.Parse(dr["md1_attachment"].ToString()))
			{
				listViewItem.ImageIndex = 0;
			}

			// Unopened messages are drawn in a bold copy of the list font; opened ones keep the
			// item's default font.
			if (tag1.MessageOpend)
			{
				// Font は画面に表示される項目のテキストのフォント。
				listViewItem.Font = listViewItem.Font;
			}
			else
			{
				listViewItem.Font = new Font(listViewMessage.Font.Name,
					listViewMessage.Font.Size, FontStyle.Bold);
			}

			return listViewItem;
		}

		/// <summary>
		/// listView コントロールのフォーカスのある ListViewItem を返す。なければnull。
		/// </summary>
		//インターフェイス メソッド
		private ListViewItem getSelectedFocusedListViewItem(ListView lv)
		{
			// Returns the focused item only if it is also selected. A focused but unselected item
			// yields null, as does an empty list.
			ListViewItem focusedListViewItem = null;
			if (lv.Items.Count == 0)
			{
				return focusedListViewItem;
			}

			int i;
			for (i = 0; i < lv.SelectedItems.Count; i++)
			{
				if (lv.SelectedItems[i].Focused)
				{
					focusedListViewItem = lv.SelectedItems[i];
					break;
				}
			}

			return focusedListViewItem;
		}

		/// <summary>
		/// 画面表示中のメールデータを表示する。
		/// </summary>
		//インターフェイス メソッド
		private void displayCurrentMessage()
		{
			// Marshals itself onto the UI thread when a worker calls it.
			if (this.InvokeRequired)
			{
				d_displayCurrentMessage d =
					new d_displayCurrentMessage(displayCurrentMessage);
				this.Invoke(d, new object[] { });
				return;
			}

			// フォーカスのあるアイテムのみ表示する
			ListViewItem listViewItem = null;

			// 表示を薄くし、メニューを外す
			richDisplayText.ForeColor = SystemColors.GrayText;
			// The pane starts grayed, with no context menus. Only a focused item that is also
			// selected restores normal colors and menus below; a focused but unselected item is
			// still shown, grayed.
			listViewPartMessage.ForeColor = SystemColors.GrayText;
			richDisplayText.ContextMenuStrip = null;
			listViewMessage.ContextMenuStrip = null;
			listViewPartMessage.ContextMenuStrip = null;

			richDisplayText.Clear();
			listViewPartMessage.Items.Clear();

			// With an empty list or no focused item, the placeholder headers are restored and the
			// panes stay cleared.
			if (listViewMessage.Items.Count == 0)
			{
				labelHeader1.Text = "Sender:          To:";
				labelHeader2.Text = "Subject:          Date:";
				return;
			}

			int i;
			for (i = 0; i < this.listViewMessage.Items.Count; i++)
			{
				if (this.listViewMessage.Items[i].Focused)
				{
					listViewItem = listViewMessage.Items[i];
					break;
				}
			}

			if (listViewItem == null)
			{
				labelHeader1.Text = "Sender:          To:";
				labelHeader2.Text = "Subject:          Date:";
				return;
			}

			// セレクトしたなら表示する・メニューを濃くする
			for (i = 0; i < this.listViewMessage.SelectedItems.Count; i++)
			{
				ListViewItem tmpLvi = listViewMessage.SelectedItems[i];
				if (tmpLvi.Focused)
				{
					// セレクトしたなら表示する
					listViewItem = tmpLvi;

					// メニューを濃くする
					richDisplayText.ForeColor = SystemColors.WindowText;
					listViewPartMessage.ForeColor = SystemColors.WindowText;
					listViewMessage.ContextMenuStrip = _cmenuMessage;
					richDisplayText.ContextMenuStrip = _cmenuMessage;
					listViewPartMessage.ContextMenuStrip = _cmenuAttachmentListView;
					break;
				}
			}

			// listViewItem から _currentMessageDataId を更新する
			MessageListViewItemTag tag = (MessageListViewItemTag)listViewItem.Tag;
			// _currentMessageDataId is the message the attachment handlers act on, so it is
			// updated here before any of them can run.
			_currentMessageDataId = tag.MessageDataId;

			// MDB データを取り出す
			DataRow mdbDtMd1 = AppCommon.DvMd1.Table.Rows.Find(
				this._currentMessageDataId);
			// Rows.Find works on the table's primary key and ignores DvMd1's folder RowFilter.
			DataRow mdbDtMd2 = AppCommon.DvMd2.Table.Rows.Find(
				this._currentMessageDataId);

			// 付属物の表示
			if (mdbDtMd2 != null)
			{
				// 付属物のタグを取り出す
				string[] mime形式 = mdbDtMd2["md2_type"].ToString().Split('\t');
				// Index i2 pairs the four tab-separated lists, and parts with an empty file name
				// are not listed. Example: a file name value of an empty entry, a tab and a.txt
				// lists only a.txt, using the second entry of the type, encoding and cache id
				// lists.
				string[] mimeファイル名 = mdbDtMd2["md2_filename"].ToString().Split('\t');
				string[] mime文字コード = mdbDtMd2["md2_encoding"].ToString().Split('\t');
				string[] partCacheId = mdbDtMd2["md2_cacheid"].ToString().Split('\t');

				// 付属物の一覧を作る
				if (mimeファイル名 != null)
				{
					for (int i2 = 0; i2 < mimeファイル名.Length; i2++)
					{
						if (mimeファイル名[i2] != "")
						{
							this.attachmentListAddItem(
								mime形式[i2], mimeファイル名[i2], mime文字コード[i2], partCacheId[i2]);
						}
					}
				}
				// 本文
				richDisplayText.Text = mdbDtMd2["md2_text"].ToString();
			}

			// ヘッダーの表示
			string from = mdbDtMd1["md1_from"].ToString();
			// Unlike the list's date column, the header prints md1_date1 as stored, without
			// blanking AppCommon.MaxDate.
			string to = mdbDtMd1["md1_to"].ToString();
			string subject = mdbDtMd1["md1_subject"].ToString();
			string date = mdbDtMd1["md1_date1"].ToString();
			labelHeader1.Text = "Sender: " + from + "    To: " + to;
			labelHeader2.Text = "Subject: " + subject + "    Date: " + date;
		}

		/// <summary>
		/// attachmentList に指定された内容の項目を追加する。
		/// </summary>
		// パーツ一覧の項目を追加する
		//インターフェイス メソッド
		private void attachmentListAddItem(
			string type, string fileName, string enc, string cacheId)
		{
			// Gets an icon for the attachment's type by writing a placeholder file with the same
			// extension into the work folder and asking AwIcon for that file's icon. Any failure
			// there is ignored, and the item is still added.
			ListViewItem listViewItem = new ListViewItem();
			AppPartMessageListViewItemTag tag = new AppPartMessageListViewItemTag();

			try
			{
				// 一時ファイルに書き出す
				string ext = Path.GetExtension(fileName);
				// All attachments with the same extension reuse one placeholder path, so the work
				// folder gains one file per extension rather than one per attachment.
				string workPath = AppCommon.AppWorkSpacePath + @"\" + @"dummy" + ext;

				byte[] dummyData = null;
				AwFileProcessing.WriteBytes(workPath, dummyData);

				// アイコンを登録し
				imageListPartMessage.Images.Add(AwIcon.GetIcon(workPath));
			}
			catch
			{
			}

			tag.Type = type;
			tag.FileName = fileName;
			tag.Encoding = enc;
			tag.CacheId = cacheId;
			listViewItem.Text = Path.GetFileNameWithoutExtension(tag.FileName);
			listViewItem.Tag = tag;
			// Points at the last image in the list, which is the one just added when the icon
			// lookup succeeded.
			listViewItem.ImageIndex = imageListPartMessage.Images.Count - 1;

			// 項目を追加する
			listViewPartMessage.Items.Add(listViewItem);
		}

		/// <summary>
		/// 選択された添付ファイルを削除する。
		/// </summary>
		//インターフェイス メソッド
		private void deleteSelectedAttachment()
		{
			string message;
			// Requires a selected attachment and an existing source message file, and asks for
			// confirmation with No as the default button.
			if (listViewPartMessage.SelectedItems.Count == 0)
			{
				message = "There is not a selected file.    ";
				System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.OK
					, System.Windows.Forms.MessageBoxIcon.Asterisk);
				return;
			}
			if (AppCommon.GetSrcMessageExists(this._currentMessageDataId, true) == false)
			{
				message = "The source message is not found.    ";
				System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.OK
					, System.Windows.Forms.MessageBoxIcon.Asterisk);
				return;
			}

			message = "Is deleted completely. Are you all right?    ";
			System.Windows.Forms.DialogResult result =
				System.Windows.Forms.MessageBox.Show(
				message, "Confirmation"
				, System.Windows.Forms.MessageBoxButtons.YesNo
				, System.Windows.Forms.MessageBoxIcon.Asterisk
				, System.Windows.Forms.MessageBoxDefaultButton.Button2);
			if (result == System.Windows.Forms.DialogResult.No)
			{
				return;
			}

			// MIME エンコーディング
			Encoding enc = AppCommon.GetSrcMessageEncoding(this._currentMessageDataId, true);
			// Falls back to AppCommon.CharsetEnc when the source message's own encoding cannot be
			// determined. The same fallback appears wherever a source file is read or rewritten.
			if (enc == null)
			{
				enc = AppCommon.CharsetEnc;
			}

			// 添付ファイルを廃棄し
			int i;
			for (i = 0; i < listViewPartMessage.SelectedItems.Count; i++)
			{
				// カーソルを砂時計にする
				System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

				// パート情報
				AppPartMessageListViewItemTag tag = (AppPartMessageListViewItemTag)
					listViewPartMessage.SelectedItems[i].Tag;

				// 添付ファイルを廃棄する。
				AppCommon.DeleteSrcMessageAttachment(
					this._currentMessageDataId, true, enc, tag.FileName, tag.CacheId);
				// パートキャッシュを削除する。
				string cachePath =
					AppCommon.GetSrcMessagePartCachePath(tag.CacheId);
				// Each selected part is first cut out of the source message file, then its part
				// cache file is deleted.
				File.Delete(cachePath);

				// 開放
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
				// カーソルを元に戻す
				System.Windows.Forms.Cursor.Current = Cursors.Default;
			}

			// Reloading rebuilds the cache and database rows from the edited source file for every
			// selected message. It then refreshes the list and preview, so the removed parts
			// disappear.
			menuMailReloadFromSource_Click(null, null);
		}
		#endregion

		/// <summary>
		/// 各種メニューのコンポーネントを設定する。
		/// </summary>
		//インターフェイス メソッド
		private void setupMenu()
		{
			// フラグを作る
			bool menuEditingEnabled = false;
			// Derives four flags from the first selected message and from the attachment list,
			// applies them to the Mail menu, and rebuilds all three context menus. A non-editable
			// message enables Reply, Forward and the opened-state items; an editable one enables
			// only Re-edit. Attachment items need the attachment list to have focus and a
			// selection.
			bool menuSourceEnabled = false;
			bool menuPermitedit = false;
			bool menuPartEnabled = false;

			// メール一覧の選択項目で作る
			if (0 < listViewMessage.Items.Count && 0 < listViewMessage.SelectedItems.Count)
			{
				MessageListViewItemTag tag = new MessageListViewItemTag();
				tag = (MessageListViewItemTag)listViewMessage.SelectedItems[0].Tag;

				if (tag.MessageEditable)
				{
					menuPermitedit = true;
					menuSourceEnabled = false;
				}
				else
				{
					menuPermitedit = false;
					menuSourceEnabled = true;
				}

				menuEditingEnabled = true;
			}
			else
			{
				menuEditingEnabled = false;
				menuSourceEnabled = false;
				menuPermitedit = false;
			}

			// パート一覧の選択項目で作る
			if (this.listViewPartMessage.Focused
				&& 0 < this.listViewPartMessage.SelectedItems.Count)
			{
				menuPartEnabled = true;
			}
			else
			{
				menuPartEnabled = false;
			}

			// メニューに反映させる
			menuMailRe.Enabled = menuSourceEnabled;
			menuMailFw.Enabled = menuSourceEnabled;
			menuMailEdit.Enabled = menuPermitedit;
			menuMailOpened.Enabled = menuSourceEnabled;
			menuMailUnopened.Enabled = menuSourceEnabled;
			menuMailOpenAttachment.Enabled = menuPartEnabled;
			menuMailSaveAttachment.Enabled = menuPartEnabled;
			menuMailDeleteAttachment.Enabled = menuPartEnabled;
			// setupMenu re-enables this item whenever an attachment is selected.
			// setupControlsForCurrentEdition only ever disables, which is why every caller runs it
			// right after setupMenu.
			menuMailDevelopAttachedMessage.Enabled = menuPartEnabled;
			menuMailDelete.Enabled = menuEditingEnabled;
			menuMailSource.Enabled = menuEditingEnabled;
			menuMailReloadFromSource.Enabled = menuEditingEnabled;

			// コンテキストメニュー
			// TreeViewのメニュー
			_cmenuTreeView.Items.Clear();
			// The tree menu always offers New. A system folder adds Empty Trash Box only when it
			// is Trash, and a user folder adds Delete and Rename.
			_cmenuTreeView.Items.Add(this.menuFolderNew.Text,
				null, new EventHandler(this.menuFolderNew_Click));
			if (this.treeView1.SelectedNode != null)
			{
				// Tag読み出し
				TreeNodeTag tag = (TreeNodeTag)treeView1.SelectedNode.Tag;
				if (tag.NodeName != "")
				{
					if (tag.NodeName == NodeName.Trash)
					{
						_cmenuTreeView.Items.Add(
							this.menuFolderEmptyTrashBox.Text, null,
							new EventHandler(this.menuFolderEmptyTrashBox_Click));
					}
				}
				else
				{
					_cmenuTreeView.Items.Add(
						this.menuFolderDelete.Text,
						null, new EventHandler(this.menuFolderDelete_Click));
					_cmenuTreeView.Items.Add(
						this.menuFolderRename.Text, null,
						new EventHandler(this.menuFolderRename_Click));
				}
			}
			// ListViewのメニュー
			this._cmenuMessage.Items.Clear();
			if (menuSourceEnabled)
			{
				_cmenuMessage.Items.Add(this.menuMailRe.Text,
					null, new EventHandler(this.menuMailRe_Click));
				_cmenuMessage.Items.Add(this.menuMailFw.Text,
					null, new EventHandler(this.menuMailFw_Click));
			}
			if (menuPermitedit)
			{
				_cmenuMessage.Items.Add(this.menuMailEdit.Text,
					null, new EventHandler(this.menuMailEdit_Click));
			}
			if (menuSourceEnabled)
			{
				_cmenuMessage.Items.Add(this.menuMailOpened.Text,
					null, new EventHandler(this.menuMailOpened_Click));
				_cmenuMessage.Items.Add(this.menuMailUnopened.Text,
					null, new EventHandler(this.menuMailUnopened_Click));
			}
			if (menuEditingEnabled)
			{
				_cmenuMessage.Items.Add(this.menuMailDelete.Text,
					null, new EventHandler(this.menuMailDelete_Click));
				_cmenuMessage.Items.Add(this.menuMailSource.Text,
					null, new EventHandler(this.menuMailSource_Click));
			}
			// 添付ファイル一覧のメニュー
			this._cmenuAttachmentListView.Items.Clear();
			if (menuPartEnabled)
			{
				this._cmenuAttachmentListView.Items.Add(
					this.menuMailOpenAttachment.Text, null,
					new EventHandler(this.menuMailOpenAttachment_Click));
				this._cmenuAttachmentListView.Items.Add(
					this.menuMailSaveAttachment.Text, null,
					new EventHandler(this.menuMailSaveAttachment_Click));
				this._cmenuAttachmentListView.Items.Add(
					this.menuMailDeleteAttachment.Text, null,
					new EventHandler(this.menuMailDeleteAttachment_Click));
				// Develop Attached Message, after a separator, is offered only when
				// AppValue.EditionName equals the professional edition string.
				if (AppValue.EditionName == "Professional Edition")
				{
					this._cmenuAttachmentListView.Items.Add("-");
					this._cmenuAttachmentListView.Items.Add(
						this.menuMailDevelopAttachedMessage.Text, null,
						new EventHandler(this.
						menuMailDevelopAttachedMessage_Click));
				}
			}
		}

		/// <summary>
		/// ツールストリップバーなどのコントロールを設定する。
		/// </summary>
		//インターフェイス メソッド
		private void setupControlsForCurrentEdition()
		{
			// Disables features by edition name. Any edition other than the professional one loses
			// import, export, attached-message development, the update check and clickable column
			// headers. The light edition also loses the address book, the dial-up items and
			// toolbar button 7. Nothing here re-enables a control.
			if (AppValue.EditionName != "Professional Edition")
			{
				menuFileImport.Enabled = false;
				menuFileExport.Enabled = false;
				menuMailDevelopAttachedMessage.Enabled = false;
				menuHelpUpdateCheck.Enabled = false;

				listViewMessage.HeaderStyle = ColumnHeaderStyle.Nonclickable;

				if (AppValue.EditionName == "Light Edition")
				{
					menuToolAddressBook.Enabled = false;
					menuToolBeginDialup.Enabled = false;
					menuToolEndDialup.Enabled = false;
					toolStripButton7.Enabled = false;
				}
			}
		}

		/// <summary>
		/// ステータスバーを更新する。
		/// </summary>
		/// <remarks>
		/// インターフェイス メソッド
		/// </remarks>
		private void setupStatusBar()
		{
			// 送/受信中でないなら
			if (!(this._isSending || this._isReceiving))
			{
				// フルパスを作りなおす
				TreeNode treeNode = this.treeView1.SelectedNode;
				// Skipped while sending or receiving, so the progress text stays visible;
				// otherwise it requires a selected node. The path is built from the selected node
				// up to the top, then the top node's text and the following slash are removed.
				// Example: Mail Box, Receive, Work gives Mail Box/Receive/Work, then Receive/Work;
				// selecting Mail Box itself gives an empty path.
				string path = treeNode.Text;
				string rootNodeText = treeNode.Text;
				while (treeNode.Parent != null)
				{
					treeNode = treeNode.Parent;
					rootNodeText = treeNode.Text;
					path = rootNodeText + "/" + path;
				}
				path = path.Substring(rootNodeText.Length); path = path.TrimStart('/');
				// 仕上げ

				if (1 < listViewMessage.SelectedItems.Count)
				{
					// With more than one message selected, the count is appended, for example the
					// path followed by Count of selected mails. 3.
					this.toolStripStatusLabel1.Text = path
						+ "    Count of selected mails. "
						+ this.listViewMessage.SelectedItems.Count;
				}
				else
				{
					this.toolStripStatusLabel1.Text = path;
				}
			}
		}

		/// <summary>
		/// ステータスバーのテキストを更新する。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void setStatusBarText(string text)
		{
			// The send and receive threads report progress through this method. Invoke blocks the
			// worker until the UI thread has applied the text.
			if (this.InvokeRequired)
			{
				d_setStatusBarText d = new d_setStatusBarText(setStatusBarText);
				this.Invoke(d, new object[] { text });
				return;
			}

			this.toolStripStatusLabel1.Text = text;
		}

		/// <summary>
		/// フォームが表示される前に発生します。
		/// </summary>
		//インターフェイス メソッド
		private void FormMain_Load(object sender, System.EventArgs e)
		{
			// Shows a splash form for the duration of startup, and every message box path below
			// ends it first.
			AwSplash splashDlg = new AwSplash();
			splashDlg.BeginSplash(new FormSplash());

			AppCommon.MainForm = this;

			AwIni ini = new AwIni();

			// The two AwDbExData objects wrap md1tbl and md2tbl of the data file. They are created
			// before the file is checked and filled further down.
			AppCommon.DbExDataMd1 = new AwDbExData(AppCommon.DataFileName, "md1tbl");
			AppCommon.DbExDataMd2 = new AwDbExData(AppCommon.DataFileName, "md2tbl");

			// 原信ファイルの保存フォルダ、キャッシュフォルダ、ワークスペースを作る
			if (!Directory.Exists(AppCommon.AppSrcMessagePath))
			{
				// The source message, cache and work folders are created if missing, because later
				// code writes .eml, cache and placeholder files into them.
				Directory.CreateDirectory(AppCommon.AppSrcMessagePath);
			}
			if (!Directory.Exists(AppCommon.AppCachePath))
			{
				Directory.CreateDirectory(AppCommon.AppCachePath);
			}
			if (!Directory.Exists(AppCommon.AppWorkSpacePath))
			{
				Directory.CreateDirectory(AppCommon.AppWorkSpacePath);
			}
			// データファイルが無ければ新規に作成する
			if (!File.Exists(AppCommon.DataFileName))
			{
				// A missing data file is created with the current schema, so a first run passes
				// the format check below unless creation failed.
				this.createNewDataFile(AppCommon.DataFileName);
			}

			// A file whose stamp row does not match this product and AppValue.DataVersion stops
			// the application; the file is not converted.
			if (getDataFileEnabled(AppCommon.DataFileName) == false)
			{
				splashDlg.EndSplash();
				this.Activate();

				string message;
				message = "Cannot start software because the format of the data file is not right.    \r";
				message += "Please delete or rename the data file.    ";
				System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.OK
					, System.Windows.Forms.MessageBoxIcon.Asterisk);
				// The return after Application.Exit keeps any further setup from running against
				// the unusable file.
				System.Windows.Forms.Application.Exit();
				return;
			}

			AwFormSetting froSetting = new AwFormSetting();
			froSetting.RestoreLocation(this);
			froSetting.RestoreSize(this);

			// 縦方向に並んだコンテナの分割位置
			try
			{
				// Splitter positions are those saved by FormMain_FormClosing, with the designer
				// values as fallback. A malformed entry stops this block and leaves the remaining
				// splitter as designed.
				this.splitContainer1.SplitterDistance =
					int.Parse(ini.GetValue(
					this.Name, "TreeViewNodeWidth"
					, this.splitContainer1.SplitterDistance.ToString()));
				this.splitContainer2.SplitterDistance =
					int.Parse(ini.GetValue(
					this.Name, "ListViewMessageHeight"
					, this.splitContainer2.SplitterDistance.ToString()));
			}
			catch
			{
			}

			// iniファイルから設定を読み込む
			string popPassword = "";	// パスワードは平文で返す。

			// The POP password is stored Base64-encoded and encrypted with
			// AppCommon.CryptogramKey, and is decoded here to UTF-16 text. Any failure, including
			// an empty entry, leaves popPassword empty, which later triggers the setup prompt.
			string value = ini.GetValue(Application.ProductName, "PopPassword", "");
			byte[] ba1, ba2;
			try
			{
				ba1 = Convert.FromBase64String(value);
				ba2 = AwCryptogram.Decrypt(ba1, AppCommon.CryptogramKey);
				popPassword = Encoding.Unicode.GetString(ba2);
			}
			catch
			{
			}

			// iniからデータロード
			try
			{
				// All settings share one try block, so the first malformed number stops reading
				// the rest, and later fields keep their previous values.
				AppCommon.FromName = ini.GetValue(Application.ProductName, "FromName", "");
				AppCommon.FromAddress = ini.GetValue(Application.ProductName, "FromAddress", "");

				AppCommon.PopServer = ini.GetValue(Application.ProductName, "PopServer", "");
				AppCommon.SmtpServer = ini.GetValue(Application.ProductName, "SmtpServer", "");

				AppCommon.PopUserId = ini.GetValue(Application.ProductName, "PopUserId", "");
				AppCommon.PopPassword = popPassword;

				AppCommon.LeaveMessage = bool.Parse(
					ini.GetValue(Application.ProductName, "LeaveMessage", "False"));

				AppCommon.LanguageIndex = int.Parse(
					ini.GetValue(Application.ProductName, "LanguageIndex", "0"));
				AppCommon.Charset = ini.GetValue(Application.ProductName, "Charset", "us-ascii");
				AppCommon.ContentTransferEncodingIndex = int.Parse(
					ini.GetValue(Application.ProductName, "ContentTransferEncodingIndex", "0"));
				AppCommon.SetupCurrentEncoding();
				AppCommon.FieldEncodingIndex = int.Parse(
					ini.GetValue(Application.ProductName, "FieldEncodingIndex", "0"));
				AppCommon.ParameterEncodingIndex = int.Parse(
					ini.GetValue(Application.ProductName, "ParameterEncodingIndex", "0"));
				AppCommon.AttachmentEncodingIndex = int.Parse(
					ini.GetValue(Application.ProductName, "AttachmentEncodingIndex", "0"));
				AppCommon.SetupFieldEncoding();
				AppCommon.SetupParameterEncoding();
				AppCommon.SetupAttachmentEncoding();
			}
			catch
			{
			}

			// The POP and SMTP objects get the loaded server and account values.
			// menuToolSetup_Click repeats this after the settings dialog.
			this._pop.Server = AppCommon.PopServer;
			this._pop.UserId = AppCommon.PopUserId;
			this._pop.Password = AppCommon.PopPassword;

			this._smtp.Server = AppCommon.SmtpServer;

			// データアダプタのオブジェクトを作る
			string sql;
			// Loads every header and body row into memory. The list, preview, move, copy and
			// delete code all work on these tables and write back through Update.
			sql = "SELECT * FROM md1tbl";
			AppCommon.DbExDataMd1.Fill(sql);
			sql = "SELECT * FROM md2tbl";
			AppCommon.DbExDataMd2.Fill(sql);

			// テーブルスキーマの初期値を設定する
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_messageid"].DefaultValue = "";
			// These defaults fill any column a new row leaves unset. The three date defaults are
			// fixed text of the load time rather than being evaluated per row. md1_nodeid takes
			// the value AppSystemNodeId.Receive holds when this line runs.
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_subject"].DefaultValue = "";
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_from"].DefaultValue = "";
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_to"].DefaultValue = "";
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_date1"].DefaultValue = DateTime.Now.ToString();
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_date2"].DefaultValue = DateTime.Now.ToString();
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_date3"].DefaultValue = DateTime.Now.ToString();
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_size"].DefaultValue = 0;
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_attachment"].DefaultValue = false;
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_opened"].DefaultValue = false;
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_permitedit"].DefaultValue = false;
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_permitsend"].DefaultValue = false;
			AppCommon.DbExDataMd1.View.Table.Columns[
				"md1_nodeid"].DefaultValue = AppSystemNodeId.Receive;

			AppCommon.DbExDataMd2.View.Table.Columns[
				"md2_text"].DefaultValue = "";

			// データビューを作る
			AppCommon.DvMd1 = AppCommon.DbExDataMd1.View;
			// The order is newest received first, then by delivered and sent dates. It is the
			// order setupMessageListView lists, and the reason new mail is inserted at index 0.
			AppCommon.DvMd1.Sort = "md1_date3 DESC, md1_date2 DESC, md1_date1 DESC";
			AppCommon.DvMd2 = AppCommon.DbExDataMd2.View;

			// TreeViewを作る
			setupTreeView();
			// treeView1 の SelectedNode を設定する
			string treeViewSelectedNode = ini.GetValue(
				this.Name, "TreeViewSelectedNode", "");
			// A saved folder id that parses is looked up with getNode, so an unknown id selects
			// nothing. An unparsable id falls back to the top node.
			if (treeViewSelectedNode == "")
			{
				treeView1.SelectedNode = treeView1.Nodes[0];
			}
			else
			{
				try
				{
					Guid nodeId = new Guid(treeViewSelectedNode);
					TreeNode tn = this.getNode(treeView1.Nodes, nodeId);
					this.treeView1.SelectedNode = tn;
				}
				catch
				{
					treeView1.SelectedNode = treeView1.Nodes[0];
				}
			}

			// ListViewを作る
			// コラムの初期設定
			this.listViewMessage.Columns.Add(" ", 20, HorizontalAlignment.Left);
			// The column order must match the item array built in getMessageListViewItem: icon,
			// subject, sender, to, sent, delivered, received, size.
			this.listViewMessage.Columns.Add("Subject", 100, HorizontalAlignment.Left);
			this.listViewMessage.Columns.Add("Sender", 100, HorizontalAlignment.Left);
			this.listViewMessage.Columns.Add("To", 100, HorizontalAlignment.Left);
			this.listViewMessage.Columns.Add("Sent Date", 100, HorizontalAlignment.Left);
			this.listViewMessage.Columns.Add("Delivered Date", 100, HorizontalAlignment.Left);
			this.listViewMessage.Columns.Add("Received Date", 100, HorizontalAlignment.Left);
			this.listViewMessage.Columns.Add("Size", 100, HorizontalAlignment.Right);

			// コラムの長さを復元
			try
			{
				// Widths are those saved at closing under ListColWidth_0 to ListColWidth_7. A
				// malformed entry leaves that column and the later ones at their defaults.
				this.listViewMessage.Columns[0].Width = int.Parse(
					ini.GetValue(this.Name, "ListColWidth_0", "20"));
				this.listViewMessage.Columns[1].Width = int.Parse(
					ini.GetValue(this.Name, "ListColWidth_1", "100"));
				this.listViewMessage.Columns[2].Width = int.Parse(
					ini.GetValue(this.Name, "ListColWidth_2", "100"));
				this.listViewMessage.Columns[3].Width = int.Parse(
					ini.GetValue(this.Name, "ListColWidth_3", "100"));
				this.listViewMessage.Columns[4].Width = int.Parse(
					ini.GetValue(this.Name, "ListColWidth_4", "100"));
				this.listViewMessage.Columns[5].Width = int.Parse(
					ini.GetValue(this.Name, "ListColWidth_5", "100"));
				this.listViewMessage.Columns[6].Width = int.Parse(
					ini.GetValue(this.Name, "ListColWidth_6", "100"));
				this.listViewMessage.Columns[7].Width = int.Parse(
					ini.GetValue(this.Name, "ListColWidth_7", "100"));
			}
			catch
			{
			}

			// コンテキストメニューの登録
			this.treeView1.ContextMenuStrip = this._cmenuTreeView;
			this.listViewMessage.ContextMenuStrip = this._cmenuMessage;
			this.richDisplayText.ContextMenuStrip = this._cmenuMessage;
			this.listViewPartMessage.ContextMenuStrip = this._cmenuAttachmentListView;

			setupMenu();			// メニューを設定する。
			setupControlsForCurrentEdition();		// 編集版に合わせてコントロールを設定する

			// An empty sender address, POP server, SMTP server, user id or password counts as
			// missing, and the user is offered the setup dialog.
			bool fromInfo = false;
			if (AppCommon.FromAddress == "") { fromInfo = true; }
			if (AppCommon.PopServer == "") { fromInfo = true; }
			if (AppCommon.SmtpServer == "") { fromInfo = true; }
			if (AppCommon.PopUserId == "") { fromInfo = true; }
			if (AppCommon.PopPassword == "") { fromInfo = true; }

			// 送受信情報が無ければ設定ダイアログを表示する
			if (fromInfo)
			{
				splashDlg.EndSplash();
				this.Activate();

				string message;
				DialogResult result;
				message = "Required information for the sending and receiving of mail was not found. Do you set it?    ";
				result = System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.YesNo
					, System.Windows.Forms.MessageBoxIcon.Asterisk
					, System.Windows.Forms.MessageBoxDefaultButton.Button1);
				if (result == DialogResult.Yes)
				{
					menuToolSetup_Click(null, null);
				}
			}

			splashDlg.EndSplash();

			this.Activate();
		}

		/// <summary>
		/// Form が閉じる直前に発生します。
		/// </summary>
		//インターフェイス メソッド
		private void FormMain_FormClosing(
			object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			// Persists window placement, splitter positions, the tree XML, the last selected
			// folder id and the column widths. It then requests a stop of any transfer and clears
			// temporary files.
			AwIni ini = new AwIni();
			AwFormSetting frmSetting = new AwFormSetting();

			frmSetting.SaveLocation(this);
			frmSetting.SaveSize(this);

			// 縦方向に並んだコンテナの分割位置
			ini.WriteValue(
				this.Name, "TreeViewNodeWidth",
				this.splitContainer1.SplitterDistance.ToString());
			ini.WriteValue(
				this.Name, "ListViewMessageHeight",
				this.splitContainer2.SplitterDistance.ToString());

			saveTreeView();		// TreeViewを保存する
			ini.WriteValue(
				this.Name, "TreeViewSelectedNode", this._currentNodeId.ToString());

			// コラムの長さを記憶
			ini.WriteValue(
				this.Name, "ListColWidth_0",
				listViewMessage.Columns[0].Width.ToString());
			ini.WriteValue(
				this.Name, "ListColWidth_1",
				listViewMessage.Columns[1].Width.ToString());
			ini.WriteValue(
				this.Name, "ListColWidth_2",
				listViewMessage.Columns[2].Width.ToString());
			ini.WriteValue(
				this.Name, "ListColWidth_3",
				listViewMessage.Columns[3].Width.ToString());
			ini.WriteValue(
				this.Name, "ListColWidth_4",
				listViewMessage.Columns[4].Width.ToString());
			ini.WriteValue(
				this.Name, "ListColWidth_5",
				listViewMessage.Columns[5].Width.ToString());
			ini.WriteValue(
				this.Name, "ListColWidth_6",
				listViewMessage.Columns[6].Width.ToString());
			ini.WriteValue(
				this.Name, "ListColWidth_7",
				listViewMessage.Columns[7].Width.ToString());


			// This only sets _breakRequested when a transfer is running. The polling loop in
			// menuMailSend_Click or menuMailReceive_Click is what closes the connection.
			this.menuMailBreak_Click(null, null);	// 送受信を強制中止する


			//仮eml保存ファイル掃除
			foreach (string fileName1 in
				Directory.GetFiles(AppCommon.AppSrcMessagePath, "*.tmp"))
			{
				System.IO.File.Delete(fileName1);
			}

			//キャッシュファイル掃除
			string[] cacheFiles = Directory.GetFiles(AppCommon.AppCachePath);
			{
				int i;
				DateTime dt;
				for (i = 0; i < cacheFiles.Length; i++)
				{
					// A cache file is removed once its last write is more than
					// AppCommon.CacheKeepDays old. With 7 days, a file written 8 days ago is
					// deleted and one written 6 days ago stays. Files that raise IOException are
					// skipped.
					dt = File.GetLastWriteTime(cacheFiles[i]);
					if (dt.AddDays(AppCommon.CacheKeepDays) < DateTime.Now)
					{
						try
						{
							File.Delete(cacheFiles[i]);
						}
						catch (IOException)
						{
						}
					}
				}
			}

			//本文リードファイル掃除
			foreach (string fileName1 in
				Directory.GetFiles(AppCommon.AppWorkSpacePath))
			{
				// Empties the work folder, which holds the attachment icon placeholders; files
				// that raise IOException are skipped.
				try
				{
					File.Delete(fileName1);
				}
				catch (IOException)
				{
				}
			}

			System.GC.Collect();
			System.GC.WaitForPendingFinalizers();

			this.menuToolEndDialup_Click(null, null);
		}

		/// <summary>
		/// アクティブになると発生します。
		/// </summary>
		//インターフェイス メソッド
		private void FormMain_Activated(object sender, System.EventArgs e)
		{
			// AppCommon.NeedControlsUpdate lets other code request a full refresh at the next
			// activation. The flag is cleared afterwards, so later activations do nothing.
			if (AppCommon.NeedControlsUpdate)
			{
				// メール一覧
				this.setupMessageListView(true);
				this.displayCurrentMessage();
				// メニュー
				this.setupMenu();
				// メニューのグレイ表示
				this.setupControlsForCurrentEdition();
				// ステータスバー
				this.setupStatusBar();
				// 更新ビットを消す
				AppCommon.NeedControlsUpdate = false;
			}
		}

		/// <summary>
		/// キーが押下されたときに発生します。
		/// </summary>
		private void FormMain_KeyDown(
			object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// KeyPreview is on, so Escape pressed anywhere in the form requests a send/receive
			// stop.
			if (e.KeyCode == Keys.Escape)
			{
				this.menuMailBreak_Click(null, null);	// 送受信を強制中止する
			}
		}

		/// <summary>
		/// インポートを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFileImport_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// エクスポートを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFileExport_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// 最適化を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFileCompact_Click(object sender, System.EventArgs e)
		{
			// Compacts the data file through AwDao and reports the result; the in-memory tables
			// are not reloaded.
			AwDao adao = new AwDao();

			// カーソルを砂時計にする
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// データベースを最適化する
			bool ok = adao.CompactDatabase(AppCommon.DataFileName);

			// カーソルを元に戻す
			System.Windows.Forms.Cursor.Current = Cursors.Default;

			string message;
			if (ok)
			{
				message = "Compacted the data file.    ";
			}
			else
			{
				message = "An error occurred.    ";
			}
			System.Windows.Forms.MessageBox.Show(
				message, "Confirmation"
				, System.Windows.Forms.MessageBoxButtons.OK
				, System.Windows.Forms.MessageBoxIcon.Asterisk);
		}

		/// <summary>
		/// 一時ファイルの削除を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFileDeleteTemp_Click(object sender, System.EventArgs e)
		{
			// メール情報ファイル掃除
			foreach (string fileName in
				Directory.GetFiles(AppCommon.AppSrcMessagePath, "*.tmp"))
			{
				File.Delete(fileName);
			}
			// キャッシュファイル掃除
			foreach (string fileName in
				Directory.GetFiles(AppCommon.AppCachePath))
			{
				File.Delete(fileName);
			}
			// 本文リードファイル掃除
			foreach (string fileName in
				Directory.GetFiles(AppCommon.AppWorkSpacePath))
			{
				File.Delete(fileName);
			}

			System.GC.Collect();
			System.GC.WaitForPendingFinalizers();

			// 完了
			string message;
			message = "Deleted temporary files.    ";

			System.Windows.Forms.MessageBox.Show(
				message, "Confirmation"
				, System.Windows.Forms.MessageBoxButtons.OK
				, System.Windows.Forms.MessageBoxIcon.Asterisk);
		}

		/// <summary>
		/// 終了を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFileExit_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// 新規を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFolderNew_Click(object sender, System.EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;

			// The folder goes under the selected node, or at the top level when none is selected,
			// and the tree is saved right away.
			this.treeView1.Focus();

			this.treeView1.BeginUpdate();

			TreeNodeCollection tnc;
			if (this.treeView1.SelectedNode != null)
			{
				tnc = this.treeView1.SelectedNode.Nodes;
			}
			else
			{
				tnc = this.treeView1.Nodes;
			}
			this.addNode(tnc);

			this.treeView1.EndUpdate();

			saveTreeView();	// TreeViewを保存する

			Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 削除を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFolderDelete_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			// ノードを削除してデータを更新する
			if (this.treeView1.SelectedNode != null)
			{
				// deleteNode may refuse, prompt, purge, or move the folder into Trash.
				this.deleteNode(this.treeView1.SelectedNode);

				// データを読み直す
				AppCommon.DbExDataMd1.Clear();
				// Clear then Refill reloads both in-memory tables from the file, so the list
				// reflects the deleted rows.
				AppCommon.DbExDataMd1.Refill();
				AppCommon.DbExDataMd2.Clear();
				AppCommon.DbExDataMd2.Refill();
				// コントロールを更新する
				this.setupMessageListView(false);
				this.setupMessageListViewSelectedIndex(0);
				this.displayCurrentMessage();
				this.setupMenu();
				this.setupControlsForCurrentEdition();
				this.setupStatusBar();
			}
			// The tree is saved even when nothing was selected.
			saveTreeView();	// TreeViewを保存する
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 名前の変更を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFolderRename_Click(object sender, System.EventArgs e)
		{
			if (this.treeView1.SelectedNode != null)
			{
				TreeNode tn = this.treeView1.SelectedNode;

				// Tag読み出し
				TreeNodeTag tag = (TreeNodeTag)tn.Tag;

				// System folders refuse renaming. For user folders, label editing is switched on
				// and an edit session is started, which treeView1_AfterLabelEdit completes.
				if (tag.NodeName != "")
				{
					treeView1.LabelEdit = false;
					string message;
					message = "Cannot rename of the system folders.    ";
					System.Windows.Forms.MessageBox.Show(
						message, "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.OK
						, System.Windows.Forms.MessageBoxIcon.Asterisk);
					return;
				}
				else
				{
					treeView1.LabelEdit = true;
				}
				tn.BeginEdit();
			}
		}

		/// <summary>
		/// 全てのフォルダを並び替えを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFolderSortAll_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Cursor.Current =
				System.Windows.Forms.Cursors.WaitCursor;

			treeView1.BeginUpdate();

			// TreeViewを並び変える
			// Tag読み込み
			TreeNodeTag tag = (TreeNodeTag)treeView1.SelectedNode.Tag;
			// Requires a selected node. Its id is kept because sorting clears and re-adds nodes,
			// and the node is reselected by id afterwards.
			Guid srcNodeId = tag.NodeId;
			sortNode(treeView1.Nodes, true);
			setupNodeExpanded(treeView1.Nodes);
			treeView1.SelectedNode = getNode(treeView1.Nodes, srcNodeId);
			saveTreeView();		// TreeViewを保存する

			treeView1.EndUpdate();

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// カレントフォルダを並び替えを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFolderSortCurrent_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Cursor.Current =
				System.Windows.Forms.Cursors.WaitCursor;

			treeView1.BeginUpdate();

			// TreeViewを並び変える
			// Tag読み込み
			TreeNodeTag tag = (TreeNodeTag)treeView1.SelectedNode.Tag;
			Guid srcNodeId = tag.NodeId;
			// Sorts only the selected node's siblings, not their children, and getNode searches
			// just that collection to reselect it.
			TreeNodeCollection tnc = getNodeBelongCollection(treeView1.SelectedNode);
			sortNode(tnc, false);
			setupNodeExpanded(treeView1.Nodes);
			treeView1.SelectedNode = getNode(tnc, srcNodeId);
			saveTreeView();		// TreeViewを保存する

			treeView1.EndUpdate();

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// ゴミ箱を空にするを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuFolderEmptyTrashBox_Click(object sender, System.EventArgs e)
		{
			string message;
			DialogResult result;
			message = "Do you empty the Trash Box?    ";
			result = System.Windows.Forms.MessageBox.Show(
				message, "Confirmation"
				, System.Windows.Forms.MessageBoxButtons.YesNo
				, System.Windows.Forms.MessageBoxIcon.Asterisk
				, System.Windows.Forms.MessageBoxDefaultButton.Button2);
			if (result == DialogResult.No)
			{
				return;
			}

			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// ゴミ箱のメールを全部削除する
			TreeNode ndTrash = this.getNode(
				this.treeView1.Nodes, AppSystemNodeId.Trash);
			// Deletes the messages in Trash and all its subfolders for good, because deleteMessage
			// sees them as inside Trash. It commits, then removes every subfolder node, and
			// expects the Trash node to exist.
			this.deleteMessagesInNode(ndTrash, true, false);
			AppCommon.DbExDataMd1.Update();
			AppCommon.DbExDataMd2.Update();

			// ゴミ箱からノードを全部削除する
			while (0 < ndTrash.Nodes.Count)
			{
				// Removing index 0 each time avoids skipping nodes while the collection shrinks.
				ndTrash.Nodes[0].Remove();
			}

			// データを読み直す
			AppCommon.DbExDataMd1.Clear();
			AppCommon.DbExDataMd1.Refill();
			AppCommon.DbExDataMd2.Clear();
			AppCommon.DbExDataMd2.Refill();
			// 表示を更新する
			this.setupMessageListView(false);
			this.setupMessageListViewSelectedIndex(0);
			this.displayCurrentMessage();
			this.setupMenu();
			this.setupControlsForCurrentEdition();
			this.setupStatusBar();

			this.saveTreeView();	// TreeViewを保存する

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 新規を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailNew_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			FormMailEdit fme;
			fme = new FormMailEdit();
			fme.Show();

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 返信を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailRe_Click(object sender, System.EventArgs e)
		{
			if (this.listViewMessage.Items.Count == 0) { return; }
			if (this.listViewMessage.SelectedItems.Count == 0) { return; }

			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// 選択された分だけ新しいフォームで返信を開く
			int i;
			MessageListViewItemTag tag;
			FormMailEdit fme;
			// Opens one reply editor per selected message whose source file exists. Each missing
			// source produces its own message box and is skipped.
			for (i = 0; i < this.listViewMessage.SelectedItems.Count; i++)
			{
				tag = (MessageListViewItemTag)this.listViewMessage.SelectedItems[i].Tag;
				if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true))
				{
					fme = new FormMailEdit(tag.MessageDataId, tag.MessageNodeId, AppMessageType.Re);
					fme.Show();
				}
				else
				{
					string message;
					message = "The source message is not found.    ";
					System.Windows.Forms.MessageBox.Show(
						message, "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.OK
						, System.Windows.Forms.MessageBoxIcon.Asterisk);
				}
			}

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 転送を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailFw_Click(object sender, System.EventArgs e)
		{
			if (this.listViewMessage.Items.Count == 0) { return; }
			if (this.listViewMessage.SelectedItems.Count == 0) { return; }

			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// 選択された分だけ新しいフォームで転送を開く
			int i;
			MessageListViewItemTag tag;
			FormMailEdit fme;
			// Opens one forward editor per selected message whose source file exists; the others
			// are reported one by one.
			for (i = 0; i < this.listViewMessage.SelectedItems.Count; i++)
			{
				tag = (MessageListViewItemTag)this.listViewMessage.SelectedItems[i].Tag;
				if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true))
				{
					fme = new FormMailEdit(tag.MessageDataId, tag.MessageNodeId, AppMessageType.Fw);
					fme.Show();
				}
				else
				{
					string message;
					message = "The source message is not found.    ";
					System.Windows.Forms.MessageBox.Show(
						message, "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.OK
						, System.Windows.Forms.MessageBoxIcon.Asterisk);
				}
			}

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 再編集を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailEdit_Click(object sender, System.EventArgs e)
		{
			if (this.listViewMessage.Items.Count == 0) { return; }
			if (this.listViewMessage.SelectedItems.Count == 0) { return; }

			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// 選択された分だけ新しいフォームで編集を開く
			int i;
			MessageListViewItemTag tag;
			// Only rows with md1_permitedit open in the editor; non-editable selections are
			// skipped silently.
			for (i = 0; i < this.listViewMessage.SelectedItems.Count; i++)
			{
				tag = (MessageListViewItemTag)this.listViewMessage.SelectedItems[i].Tag;

				// MDB データを取り出す
				DataRow mdbDtMd1 = AppCommon.DvMd1.Table.Rows.Find(
					tag.MessageDataId);

				// 編集許可があり、.eml があるときだけ編集できる
				if (bool.Parse(mdbDtMd1["md1_permitedit"].ToString()))
				{
					if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true))
					{
						Guid nodeId = (Guid)mdbDtMd1["md1_nodeid"];
						FormMailEdit fme;
						fme = new FormMailEdit(
							tag.MessageDataId, nodeId, AppMessageType.Normal);
						fme.Show();
						// 再編集したメールは送信不許可にする
						mdbDtMd1["md1_permitsend"] = false;
						// Once the editor is open, the row's send permission is cleared and
						// committed. sendMessage_Thread therefore ignores the message until
						// something sets md1_permitsend again, such as a move into Send.
						AppCommon.DbExDataMd1.Update();
					}
					else
					{
						string message;
						message = "The source message is not found.    ";
						System.Windows.Forms.MessageBox.Show(
							message, "Confirmation"
							, System.Windows.Forms.MessageBoxButtons.OK
							, System.Windows.Forms.MessageBoxIcon.Asterisk);
					}
				}
			}
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 送受信を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailSR_Click(object sender, System.EventArgs e)
		{
			// 送受信モードにする
			_isSendReceiveMode = true;

			// 送信後に受信するマークを付ける
			this._isReceiveWaiting = true;

			// 送信に行く
			menuMailSend_Click(null, null);

			// Runs send then receive. The mode flag stops the two handlers from queuing each
			// other, and the preset _isReceiveWaiting makes menuMailSend_Click start the receive
			// when sending ends. Both transfers have finished by the time these flags are reset.
			_isSendReceiveMode = false;
			_breakRequested = false;
		}

		/// <summary>
		/// 送信を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailSend_Click(object sender, System.EventArgs e)
		{
			// 送信待ちにする
			if (!this._isSendReceiveMode)
			{
				// Outside send-and-receive mode, a Send request is remembered even if a receive is
				// running. Example: while receiving, clicking Send sets _isSendWaiting and returns
				// at the busy check; menuMailReceive_Click then calls this method again after its
				// receive.
				this._isSendWaiting = true;
			}

			// すでに送信中または受信中なら戻る
			if (this._isSending || this._isReceiving) { return; }

			// 送信中にする
			_isSending = true;

			// 送信デリゲート
			d_sendMessage d = new d_sendMessage(this.sendMessage_Thread);
			// sendMessage_Thread runs on a thread-pool thread, and sendMessage_Callback clears
			// _isSending when it ends.
			IAsyncResult ar = d.BeginInvoke(
				new AsyncCallback(this.sendMessage_Callback), null);

			// 待つ
			while (this._isSending)
			{
				// Polls every 10 ms and pumps UI messages with DoEvents, so the window stays
				// responsive and Escape or Break can be handled. This handler does not return
				// until sending has ended.
				System.Threading.Thread.Sleep(10);
				System.Windows.Forms.Application.DoEvents();
				// On a break request, error boxes are suppressed, the SMTP connection is
				// force-closed so the worker's pending call fails, and any queued receive is
				// cancelled.
				if (this._breakRequested)
				{
					// エラーを表示せずに中断する
					this._showErrMsg = false;
					_smtp.ForciblyClose();
					this._breakRequested = false;
					this._isReceiveWaiting = false;
				}
			}
			d.EndInvoke(ar);

			//メニュー
			this.setupMenu();
			// メニューのグレイ表示
			this.setupControlsForCurrentEdition();		// 編集版に合わせてコントロールを設定する
			// ステータスバー
			this.setupStatusBar();

			// エラー表示を元に戻す
			this._showErrMsg = true;

			// 送信待ちを解除する
			this._isSendWaiting = false;

			// 受信待ちなら受信を行う
			if (this._isReceiveWaiting)
			{
				// A queued receive, from send-and-receive mode or from a Receive click during
				// sending, starts now. _isSendWaiting was cleared above, so the receive handler
				// does not start another send.
				this.menuMailReceive_Click(null, null);
			}
		}

		/// <summary>
		/// 受信を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailReceive_Click(object sender, System.EventArgs e)
		{
			// 受信待ちにする
			if (!this._isSendReceiveMode)
			{
				// Outside send-and-receive mode, a Receive request is remembered even while a send
				// is running; menuMailSend_Click starts it after sending ends.
				this._isReceiveWaiting = true;
			}

			// すでに送信中または受信中なら戻る
			if (this._isSending || this._isReceiving) { return; }

			// 受信中にする
			_isReceiving = true;

			// 受信デリゲート
			d_receiveMessage d = new d_receiveMessage(this.receiveMessage_Thread);
			IAsyncResult ar = d.BeginInvoke(
				new AsyncCallback(this.receiveMessage_Callback), null);

			// 待つ
			while (this._isReceiving)
			{
				System.Threading.Thread.Sleep(10);
				System.Windows.Forms.Application.DoEvents();
				if (this._breakRequested)
				{
					// エラーを表示せずに中断する
					this._showErrMsg = false;
					// On a break request, error boxes are suppressed, the POP connection is
					// force-closed, and any queued send is cancelled.
					this._pop.ForciblyClose();
					this._breakRequested = false;
					this._isSendWaiting = false;
				}
			}
			d.EndInvoke(ar);

			//メニュー
			this.setupMenu();
			// メニューのグレイ表示
			this.setupControlsForCurrentEdition();		// 編集版に合わせてコントロールを設定する
			// ステータスバー
			this.setupStatusBar();		// ステータスバーを編集する

			// 新規受信件数をリセットする
			this._newReceivedCount = 0;

			// エラー表示を元に戻す
			this._showErrMsg = true;

			// 受信待ちを解除する
			this._isReceiveWaiting = false;

			// 送信待ちなら送信を行う
			if (this._isSendWaiting)
			{
				// A Send requested during the receive runs now. In send-and-receive mode
				// _isSendWaiting stays false, so the sequence ends after the receive.
				this.menuMailSend_Click(null, null);
			}
		}

		/// <summary>
		/// 送受信の中止を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailBreak_Click(object sender, System.EventArgs e)
		{
			// Only sets a flag, which the polling loop of the running send or receive acts on. A
			// request made while idle is ignored.
			if (this._isSending || this._isReceiving) { this._breakRequested = true; }
		}

		/// <summary>
		/// 送信箱のメールを送信する。別スレッドで実行される。
		/// </summary>
		//インターフェイス メソッド
		private void sendMessage_Thread()
		{
			// データベースの作成
			AwDbExData adbes;

			// Worker for sending: it loads Send-folder rows that have md1_permitsend into a
			// private AwDbExData and connects once. Each loop pass stamps a fresh Date and
			// Message-Id into the first row's source file and sends it. Because the view is
			// filtered to the Send folder, a row refiled into Sent leaves the view and dv1[0]
			// becomes the next message.
			try
			{
				// データベースを初期化する
				adbes = new AwDbExData(AppCommon.DataFileName, "md1tbl");
				string sql;

				// 送信リストを作る
				sql = "SELECT * FROM md1tbl";
				// The SQL uses the database's braced Guid literal; the DataView RowFilter below
				// uses the quoted string form instead.
				sql = sql + " WHERE md1_nodeid = {" + AppSystemNodeId.Send.ToString() + "}";
				sql += " AND md1_permitsend = TRUE";
				adbes.Fill(sql);
				DataView dv1 = adbes.View;

				// ステータスバーを表示する
				int sentCount = 0;
				string message = "Sending (Esc=Interrupt)";
				this.setStatusBarText(message);

				// 送信件数
				dv1.RowFilter = "md1_nodeid = '" + AppSystemNodeId.Send.ToString() + "'";//'nnn'
				// totalCount is taken before sending and only feeds the n / total progress text.
				int totalCount = dv1.Count;

				// メッセージ送信開始
				if (this._smtp.Connect() == false)
				{
					if (this._showErrMsg)
					{
						message = "Cannot connect to the SMTP server.    ";
						System.Windows.Forms.MessageBox.Show(
							message, "Confirmation"
							, System.Windows.Forms.MessageBoxButtons.OK
							, System.Windows.Forms.MessageBoxIcon.Asterisk);
					}
					// A connection failure ends the thread; the finally block still reloads the
					// data and closes SMTP.
					return;
				}

				while (0 < dv1.Count)
				{
					// 先頭行を送信する
					Guid mdbId = (Guid)(dv1[0])["md1_id"];
					string eml1 = AppCommon.GetSrcMessagePath(mdbId, true);
					Encoding oriEnc = AppCommon.GetSrcMessageEncoding(mdbId, true);
					if (oriEnc == null)
					{
						oriEnc = AppCommon.CharsetEnc;
					}
					// 送信日付
					string date = DateTime.Now.ToString("r");
					// The r format gives an RFC 1123 date from local time with a trailing GMT
					// label, and that label is replaced by the local offset without its colon. For
					// example, an offset of +09:00 turns GMT into +0900.
					string zone1 = DateTime.Now.ToString("zzz").Replace(":", "");
					date = date.Replace("GMT", zone1);
					AppCommon.ReplaceSrcMessageHeaderFieldValue(
						mdbId, true, oriEnc, "Date", date);
					// Message-ID
					int atmark = AppCommon.FromAddress.IndexOf("@");
					// The Message-Id is a new Guid followed by the sender's domain part, so a
					// FromAddress of user@host gives <guid@host>. Without an @,
					// AppCommon.FromAddress itself is prefixed with @ and used whole as the
					// suffix.
					if (atmark < 0)
					{
						atmark = 0;
						AppCommon.FromAddress = "@" + AppCommon.FromAddress;
					}
					string postfix = AppCommon.FromAddress.Substring(atmark).Trim();
					string messageId = "<" + Guid.NewGuid().ToString() + postfix + ">";
					AppCommon.ReplaceSrcMessageHeaderFieldValue(
						mdbId, true, oriEnc, "Message-Id", messageId);
					// MDB ファイルの値を置き換える
					dv1[0].BeginEdit();
					// The database copy of the id is updated to match the rewritten header.
					dv1[0]["md1_messageid"] = messageId;
					dv1[0].EndEdit();

					sentCount++;
					long fileSize = AwFileProcessing.GetSize(eml1);
					message = "Sending (Esc=Interrupt)  "
						+ sentCount.ToString() + " / "
						+ totalCount.ToString()
						+ "  Size = " + fileSize.ToString("#,###");
					this.setStatusBarText(message);

					// The whole source file is read as text in its own encoding and handed to the
					// SMTP object.
					bool isSend = _smtp.SendMessage(
						AwFileProcessing.ReadText(eml1, oriEnc), oriEnc);

					if (isSend)
					{
						// 送信済みにする
						dv1[0].BeginEdit();
						// Success stamps the sent date, refiles the row into Sent and commits it,
						// which also drops it out of dv1.
						dv1[0]["md1_date1"] = DateTime.Now.ToString();
						dv1[0]["md1_nodeid"] = AppSystemNodeId.Sent;
						dv1[0].EndEdit();
						adbes.Update();
					}
					else
					{
						// 送信出来なかったら、変更を無効にする
						dv1[0].CancelEdit();

						// After a break request the failure is silent. Otherwise one error box is
						// shown. Either way the loop ends and the remaining messages stay in Send.
						if (this._showErrMsg == false)
						{
							break;
						}

						message = "An error occurred.    ";
						System.Windows.Forms.MessageBox.Show(
							message, "Confirmation"
							, System.Windows.Forms.MessageBoxButtons.OK
							, System.Windows.Forms.MessageBoxIcon.Asterisk);
						break;
					}
				}
			}
			catch
			{
			}
			finally
			{
				// The shared tables are committed and reloaded on the UI thread through Invoke.
				// Being in finally, this also runs after an early return or an exception.
				this.Invoke(new MethodInvoker(delegate
				{
					AppCommon.DbExDataMd1.Update();		// データを更新する
					AppCommon.DbExDataMd1.Refill();		// データを読み直す
				}));
				// カレントノードの表示を更新する
				if (this._currentNodeId == AppSystemNodeId.Send
					|| this._currentNodeId == AppSystemNodeId.Sent)
				{
					// The list is rebuilt only when the Send or Sent folder is on screen, through
					// the self-marshalling helpers.
					this.setupMessageListView(false);
					this.setupMessageListViewSelectedIndex(0);
					this.displayCurrentMessage();
				}
				// メモリを開放する。
				adbes = null;
				// Closing in finally releases the SMTP connection on every exit path.
				this._smtp.Close();
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
			}
		}

		/// <summary>
		/// 送信スレッドが終了したときに呼び出される。
		/// </summary>
		/// <remarks>スレッド管理オブジェクト</remarks>
		private void sendMessage_Callback(System.IAsyncResult ar)
		{
			// Runs when sendMessage_Thread ends and releases the polling loop in
			// menuMailSend_Click.
			this._isSending = false;
		}

		/// <summary>
		/// POP サーバーからメールを受信する。別スレッドで実行される。
		/// </summary>
		//インターフェイス メソッド
		private void receiveMessage_Thread()
		{
			// データベースの作成
			AwDbData adb = new AwDbData(AppCommon.DataFileName);

			// Worker for receiving. It lists the messages on the POP server, skips those whose
			// hashed UIDL is already in uidtbl, and downloads the rest into new .eml files. For
			// each download it builds cache and database rows filed in Receive, records the hash,
			// and deletes the message from the server unless AppCommon.LeaveMessage is set.
			try
			{
				string statusbarMessage;
				// ステータスバーを表示する
				statusbarMessage = "Receiving (Esc=Interrupt)";

				this.setStatusBarText(statusbarMessage);

				// メッセージ受信開始
				if (this._pop.Connect() == false)
				{
					if (this._showErrMsg)
					{
						string message;
						message = "Cannot connect to the POP server.    ";
						System.Windows.Forms.MessageBox.Show(
							message, "Confirmation"
							, System.Windows.Forms.MessageBoxButtons.OK
							, System.Windows.Forms.MessageBoxIcon.Asterisk);
					}
					return;
				}

				// リストを取得する
				string[] listid = this._pop.GetMessageList();
				// Both lists are read by position, with entry k describing server message k+1.
				string[] uidl = this._pop.GetMessageUniqueIdList();
				int itemCount;
				if (listid == null)
				{
					itemCount = 0;
				}
				else
				{
					itemCount = listid.Length;
				}

				// UIDL が取れなかったときは、書き込み済み UIDL を消去する
				if (uidl == null)
				{
					// Without a UIDL list, every hash stays empty, and an empty hash never counts
					// as already received. The stored hashes are wiped, and every listed message
					// is downloaded.
					string sql;
					sql = "DELETE * FROM uidtbl";
					adb.Execute(sql, true);
				}

				// 受信
				for (int loop1 = 0; loop1 < itemCount; loop1++)
				{
					// ID番号
					int id = loop1 + 1;
					// POP message numbers start at 1, hence id = loop1 + 1. Each list entry is a
					// number, a space and a value. An entry of 3 2048 among ten messages shows 3 /
					// 10  Size = 2,048, and a malformed entry leaves the size at 0.
					int fileSize = 0;
					string uidlOfMessage = "";
					string hashedUidlOfMessage = "";
					try
					{
						fileSize = int.Parse(listid[loop1].Split(' ')[1]);
					}
					catch
					{
					}
					try
					{
						uidlOfMessage = uidl[loop1].Split(' ')[1];
						// The UIDL is hashed as ASCII text before it is stored or looked up, so
						// uidtbl never holds raw UIDLs. A parse failure leaves both strings empty.
						hashedUidlOfMessage = AwHash.GetHashString(
							uidlOfMessage,
							System.Text.Encoding.ASCII);
					}
					catch
					{
					}

					// ステータスバーを表示する
					statusbarMessage = "Receiving (Esc=Interrupt)  "
						+ id.ToString() + " / "
						+ itemCount.ToString()
						+ "  Size = " + fileSize.ToString("#,###");
					this.setStatusBarText(statusbarMessage);

					// 受信済みなら必要に応じて削除して次へ
					string sql;
					sql = "SELECT uid_id FROM uidtbl";
					sql = sql + " WHERE uid_id = '" + hashedUidlOfMessage + "'";
					object temp;
					temp = adb.ExecuteScalar(sql, true);
					// For a message already received, it is deleted from the server when messages
					// are not kept, and the loop moves on without downloading it.
					if (temp != null && hashedUidlOfMessage != "")
					{
						if (AppCommon.LeaveMessage == false)
						{
							this._pop.DeleteMessage(id);
						}
						continue;
					}

					// メールを受信する
					byte[] buf;
					// A null download ends the loop, with an error box unless a break suppressed
					// it. Messages already stored stay stored.
					buf = this._pop.ReceiveMessageBytes(id);
					if (buf == null)
					{
						if (this._showErrMsg == false)
						{
							break;
						}

						string message;
						message = "An error occurred.    ";
						System.Windows.Forms.MessageBox.Show(
							message, "Confirmation"
							, System.Windows.Forms.MessageBoxButtons.OK
							, System.Windows.Forms.MessageBoxIcon.Asterisk);
						break;
					}
					// Each message gets a new Guid, which names its source file and becomes its
					// md1/md2 key.
					Guid mdbId = Guid.NewGuid();
					// eml ファイルを作る
					string emlPath = AppCommon.GetSrcMessagePath(mdbId, true);
					AwFileProcessing.WriteBytes(emlPath, buf);
					// 原メールのエンコーディングを取得する
					Encoding oriEnc = AppCommon.GetSrcMessageEncoding(mdbId, true);
					// Encoding detection, cache creation and row creation all read the file just
					// written, so the write comes first.
					if (oriEnc == null)
					{
						oriEnc = AppCommon.CharsetEnc;
					}
					AppCommon.CreateCacheMessage(mdbId, true, oriEnc);	// キャッシュを作る
					AppCommon.SetupMdbDataFromSrcMessage(
						mdbId, true, oriEnc, AppSystemNodeId.Receive);	// MDB データを作る

					// If Receive is the folder on screen, the new row is prepended to the list at
					// once through insertMessageListViewItem.
					if (this._currentNodeId == AppSystemNodeId.Receive)
					{
						DataRow row = AppCommon.DbExDataMd1.GetDataRow(new object[] { mdbId });
						ListViewItem newItem = this.getMessageListViewItem(row);
						this.insertMessageListViewItem(newItem);		// 新規の項目を追加登録
					}

					// 受信済み UIDL を登録する
					sql = "Insert Into uidtbl Values ('" + hashedUidlOfMessage + "')";
					// The hash is recorded only after the message is stored, so a failure before
					// this point makes the next receive fetch the message again.
					adb.Execute(sql, true);

					// メールを削除する
					if (AppCommon.LeaveMessage == false)
					{
						this._pop.DeleteMessage(id);
					}

					this._newReceivedCount++;
				}
			}
			catch
			{
				// Any other exception ends receiving with a single error box, unless a break
				// turned error boxes off.
				if (this._showErrMsg == true)
				{
					System.Windows.Forms.MessageBox.Show(
						"An error occurred.    ", "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.OK
						, System.Windows.Forms.MessageBoxIcon.Asterisk);
				}
			}
			finally
			{
				// メモリを開放する。
				this._pop.Close();
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
			}
		}

		/// <summary>
		/// 受信スレッドが終了したときに呼び出される。
		/// </summary>
		private void receiveMessage_Callback(System.IAsyncResult ar)
		{
			// Runs when receiveMessage_Thread ends and releases the polling loop in
			// menuMailReceive_Click.
			this._isReceiving = false;
		}

		/// <summary>
		/// 送信時、認証のための POP 接続の準備操作を行う。
		/// </summary>
		private bool executePopBeforSmtp()
		{
			if (this._pop.Connect() == false)
			{
				return false;
			}
			this._pop.Close();

			System.Threading.Thread.Sleep(500);

			return true;
		}

		/// <summary>
		/// メッセージを移動する。
		/// </summary>
		//インターフェイス メソッド
		private void moveMessage(Guid id, TreeNode dstNode, bool update)
		{
			// データベースを参照する
			DataRow dr = AppCommon.DvMd1.Table.Rows.Find(id);
			// Tag読み出し
			TreeNodeTag tag = (TreeNodeTag)dstNode.Tag;

			//送信箱に移動する場合は、送信条件が整っていなければならない。
			dr.BeginEdit();
			// The node change happens inside an edit, so a failed check can be undone with
			// CancelEdit. Moving into Send requires a non-blank To and a non-empty Subject. An
			// editable message moved there also gets md1_permitsend, which is what
			// sendMessage_Thread selects on.
			dr["md1_nodeid"] = tag.NodeId;
			if (tag.NodeId == AppSystemNodeId.Send)
			{
				//宛先空のチェック。
				if (dr["md1_to"].ToString().Trim() == "")
				{
					string message;
					message = "Cannot move because a destination does not exist.    ";
					System.Windows.Forms.MessageBox.Show(
						message, "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.OK
						, System.Windows.Forms.MessageBoxIcon.Asterisk);
					dr.CancelEdit();
					return;
				}

				//件名空のチェック。
				if (dr["md1_subject"].ToString() == "")
				{
					string message;
					message = "Cannot move because a subject does not exist.    ";
					System.Windows.Forms.MessageBox.Show(
						message, "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.OK
						, System.Windows.Forms.MessageBoxIcon.Asterisk);
					dr.CancelEdit();
					return;
				}

				//編集可能状態なら送信にしても良い
				if ((bool)dr["md1_permitedit"])
				{
					dr["md1_permitsend"] = true;
				}
			}
			dr.EndEdit();

			// Callers moving many messages pass false and commit once afterwards.
			if (update)
			{
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
			}
		}

		/// <summary>
		/// メッセージを指定されたノードへコピーする。
		/// </summary>
		//インターフェイス メソッド
		private void copyMessage(Guid id, TreeNode dstNode, bool update)
		{
			// データベースを参照する
			DataRow srcMd1 = AppCommon.DvMd1.Table.Rows.Find(id);
			// Creates a new md1/md2 pair under a fresh Guid by copying every column by position
			// from the source rows, and refiles the copy into dstNode. It duplicates the source
			// .eml under the new id and adds both rows to the in-memory tables. Copies into Send
			// face the same To and Subject checks as moveMessage.
			DataRow srcMd2 = AppCommon.DvMd2.Table.Rows.Find(id);

			// Tag読み出し
			TreeNodeTag tag = (TreeNodeTag)dstNode.Tag;

			// 新規行を作る
			DataRow dstMd1 = AppCommon.DvMd1.Table.NewRow();
			DataRow dstMd2 = AppCommon.DvMd2.Table.NewRow();

			// ユニークなメッセージIDを作る
			Guid gi = Guid.NewGuid();

			// 値をコピーする
			dstMd1.BeginEdit();
			for (int i = 0; i < dstMd1.Table.Columns.Count; i++)
			{
				dstMd1[i] = srcMd1[i];
			}
			// The copied key would collide with the source row, so md1_id is replaced before the
			// row is added.
			dstMd1["md1_id"] = gi;
			dstMd1["md1_nodeid"] = tag.NodeId;

			if (tag.NodeId == AppSystemNodeId.Send)
			{
				//宛先空のチェック。
				if (srcMd1["md1_to"].ToString().Trim() == "")
				{
					string message;
					message = "Cannot copy because a destination does not exist.    ";
					System.Windows.Forms.MessageBox.Show(
						message, "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.OK
						, System.Windows.Forms.MessageBoxIcon.Asterisk);
					srcMd1.CancelEdit();
					return;
				}

				//件名空のチェック。
				if (srcMd1["md1_subject"].ToString() == "")
				{
					string message;
					message = "Cannot copy because a subject does not exist.    ";
					System.Windows.Forms.MessageBox.Show(
						message, "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.OK
						, System.Windows.Forms.MessageBoxIcon.Asterisk);
					srcMd1.CancelEdit();
					return;
				}

				//編集可能状態なら送信にしても良い
				if ((bool)dstMd1["md1_permitedit"])
				{
					dstMd1["md1_permitsend"] = true;
				}
			}
			dstMd1.EndEdit();

			dstMd2.BeginEdit();
			for (int i = 0; i < dstMd2.Table.Columns.Count; i++)
			{
				dstMd2[i] = srcMd2[i];
			}
			dstMd2["md2_id"] = gi;
			dstMd2.EndEdit();

			// 原電子メールファイルのコピーを作る
			AwFileProcessing.Copy(
				AppCommon.GetSrcMessagePath(id, true), AppCommon.GetSrcMessagePath(gi, true));

			// テーブルに挿入する。
			AppCommon.DvMd1.Table.Rows.Add(dstMd1);
			AppCommon.DvMd2.Table.Rows.Add(dstMd2);

			// With update false, callers can copy a batch and commit once.
			if (update)
			{
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
			}
		}

		/// <summary>
		/// 指定されたツリー ノードのメッセージを、対応するコピー先ツリー ノードへコピーする。
		/// </summary>
		/// <param name="srcNode">メッセージを検索するツリー ノード</param>
		/// <param name="dstNode">メッセージをコピーする先ツリー ノード</param>
		/// <param name="underLayer">最下層まで検索する時の指定</param>
		//インターフェイス メソッド
		private void copyMessagesInNode(
			TreeNode srcNode, TreeNode dstNode, bool underLayer, bool update)
		{
			// Walks srcNode and dstNode in parallel, pairing children by index, so dstNode must
			// mirror srcNode's shape, as a clone does. Message ids are read from the data file,
			// not from the in-memory table, so only committed rows of each source folder are
			// copied.
			if (srcNode == null || dstNode == null)
			{
				return;
			}

			int i;

			if (underLayer)
			{
				if (0 < srcNode.Nodes.Count)
				{
					for (i = 0; i < srcNode.Nodes.Count; i++)
					{
						copyMessagesInNode(
							srcNode.Nodes[i], dstNode.Nodes[i], true, update);
					}
				}
			}

			// メールデータベースを参照する sql を作る
			TreeNodeTag srcTag = (TreeNodeTag)srcNode.Tag;
			TreeNodeTag dstTag = (TreeNodeTag)dstNode.Tag;
			AwDbData objAdb = new AwDbData(AppCommon.DataFileName);
			DataTable objDt = new DataTable();
			string sql;
			sql = "SELECT * FROM md1tbl WHERE md1_nodeid = {" + srcTag.NodeId.ToString() + "}";
			objAdb.Open();
			objAdb.Fill(objDt, sql, false);
			objAdb.Close();

			// メッセージをコピーする
			for (i = 0; i < objDt.Rows.Count; i++)
			{
				// Each copy is filed under the matching destination folder.
				copyMessage((Guid)objDt.Rows[i]["md1_id"], dstNode, update);
			}
		}

		/// <summary>
		/// 指定ID のメールをゴミ箱へ移動する。ゴミ箱の中なら完全に削除する。
		/// </summary>
		/// <returns>成否</returns>
		//インターフェイス メソッド
		private bool deleteMessage(Guid id, bool confirmationMessage, bool update)
		{
			// データベースを参照する
			TreeNode ndTrash = this.getNode(
				this.treeView1.Nodes, AppSystemNodeId.Trash);
			// A message in Trash or in any of its subfolders is deleted for good, rows and .eml
			// file, after an optional confirmation that defaults to No. Anywhere else it is
			// refiled to the Trash folder itself, not to a subfolder. The method returns false
			// only when the user declines.
			DataRow dr1 = AppCommon.DvMd1.Table.Rows.Find(id);
			DataRow dr2 = AppCommon.DvMd2.Table.Rows.Find(id);
			// The message's current folder is found from the row's md1_nodeid.
			TreeNode beforeNode = this.getNode(
				this.treeView1.Nodes, (Guid)dr1["md1_nodeid"]);

			// ゴミ箱の中なら確認して削除し、他のフォルダからならゴミ箱へ移動する
			if (beforeNode == ndTrash
				|| this.getNodeRelationEnabled(ndTrash, beforeNode))
			{
				if (confirmationMessage)
				{
					string message =
						"Mail messages are completely deleted. Are you all right?    ";
					
					DialogResult result =
						System.Windows.Forms.MessageBox.Show(
						message, "Confirmation"
						, System.Windows.Forms.MessageBoxButtons.YesNo
						, System.Windows.Forms.MessageBoxIcon.Asterisk
						, System.Windows.Forms.MessageBoxDefaultButton.Button2);
					if (result == DialogResult.No)
					{
						return false;
					}
				}
				// ゴミ箱なら削除する
				dr1.Delete();
				dr2.Delete();
				if (update)
				{
					AppCommon.DbExDataMd1.Update();
					AppCommon.DbExDataMd2.Update();
				}
				// 原ファイルも削除する
				AwFileProcessing.Delete(AppCommon.GetSrcMessagePath(id, true));
			}
			else
			{
				// ゴミ箱でないならゴミ箱へ
				dr1["md1_nodeid"] = AppSystemNodeId.Trash;
				if (update)
				{
					AppCommon.DbExDataMd1.Update();
				}
			}

			return true;
		}

		/// <summary>
		/// 指定ツリー ノードを指定された深さで検索して、メールを削除する。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void deleteMessagesInNode(TreeNode tn, bool underLayer, bool update)
		{
			// Deletes, depth first, the messages in tn, and in all its subfolders when underLayer
			// is true, each through deleteMessage without confirmation. Where each folder sits
			// decides between Trash and permanent deletion. Ids come from the data file, so rows
			// not yet committed are not seen.
			if (tn == null)
			{
				return;
			}

			int i;

			if (underLayer)
			{
				if (0 < tn.Nodes.Count)
				{
					for (i = 0; i < tn.Nodes.Count; i++)
					{
						deleteMessagesInNode(tn.Nodes[i], true, update);
					}
				}
			}

			// 暫定ノードを参照する
			TreeNodeTag tag1 = (TreeNodeTag)tn.Tag;

			// 確認ボックスを出さずにループで全部削除する
			AwDbData objAdb = new AwDbData(AppCommon.DataFileName);
			DataTable objDt = new DataTable();
			string sql;
			sql = "SELECT * FROM md1tbl WHERE md1_nodeid = {" + tag1.NodeId.ToString() + "}";
			objAdb.Open();
			objAdb.Fill(objDt, sql, false);
			objAdb.Close();

			for (i = 0; i < objDt.Rows.Count; i++)
			{
				Guid id = (Guid)objDt.Rows[i]["md1_id"];
				this.deleteMessage(id, false, false);
			}

			if (update)
			{
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
			}
		}

		/// <summary>
		/// 選択メールを削除する。
		/// </summary>
		/// <param name="confirmMessage">完全に削除する前に確認する。</param>
		/// <param name="update">データベースを更新する。</param>
		//インターフェイス メソッド
		private void deleteSelectedMessage(bool confirmMessage, bool update)
		{
			// Deletes each selected message while confirming at most once. Only the first item may
			// prompt, and declining there stops before anything changes. Example: three selected
			// messages in Trash with confirmMessage true give one prompt, then all three are
			// removed.
			if (this.listViewMessage.SelectedIndices.Count == 0)
			{
				return;
			}
			for (int i = 0; i < this.listViewMessage.SelectedItems.Count; i++)
			{
				MessageListViewItemTag tag;
				tag = (MessageListViewItemTag
					)this.listViewMessage.SelectedItems[i].Tag;

				bool reConfirmMessage = false;
				if (i == 0)
				{
					if (confirmMessage)
					{
						reConfirmMessage = true;
					}
				}
				// 一個づつ消す
				bool ret = this.deleteMessage(tag.MessageDataId, reConfirmMessage, false);
				if (ret == false)
				{
					return;
				}
			}
			// Rows were changed with update false, so both tables are committed here in one step.
			if (update)
			{
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
			}
		}

		/// <summary>
		/// 選択メールの開封状態を変更する。
		/// </summary>
		//インターフェイス メソッド
		private void changeOpendSelectedMessage(bool opened)
		{
			// Sets the opened flag on every selected row and its list tag, and redraws each item
			// bold when unopened and regular when opened. md1tbl is then committed once.
			if (this.listViewMessage.Items.Count == 0)
			{
				return;
			}
			if (this.listViewMessage.SelectedItems.Count == 0)
			{
				return;
			}
			for (int i = 0; i < this.listViewMessage.SelectedItems.Count; i++)
			{
				ListViewItem lvi = this.listViewMessage.SelectedItems[i];
				MessageListViewItemTag tag;
				tag = (MessageListViewItemTag)lvi.Tag;

				// データベースを参照する
				Guid id = tag.MessageDataId;
				DataRow dr = AppCommon.DvMd1.Table.Rows.Find(id);

				// 編集
				dr["md1_opened"] = opened;
				tag.MessageOpend = opened;

				if (tag.MessageOpend)
				{
					lvi.Font = new Font(lvi.Font.Name, lvi.Font.Size,
					  FontStyle.Regular);
				}
				else
				{
					lvi.Font = new Font(lvi.Font.Name, lvi.Font.Size,
					  FontStyle.Bold);
				}
			}
			AppCommon.DbExDataMd1.Update();
		}

		/// <summary>
		/// 原メールメッセージを表示する。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailSource_Click(object sender, System.EventArgs e)
		{
			// Shows the raw source file of the focused, selected message in the body pane, decoded
			// with its detected encoding or with AppCommon.CharsetEnc.
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// フォーカスが当たっている ListViewItem を探す
			ListViewItem lvi = this.getSelectedFocusedListViewItem(
				this.listViewMessage);
			if (lvi == null)
			{
				return;
			}

			// 原メールメッセージを読み出して richDisplayText に書き込む
			MessageListViewItemTag tag;
			tag = (MessageListViewItemTag)lvi.Tag;
			if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true))
			{
				Encoding enc = AppCommon.GetSrcMessageEncoding(tag.MessageDataId, true);
				if (enc == null)
				{
					enc = AppCommon.CharsetEnc;
				}
				string eml1 = AppCommon.GetSrcMessagePath(tag.MessageDataId, true);
				this.richDisplayText.Text = AwFileProcessing.ReadText(eml1, enc);
			}
			else
			{
				string message;
				message = "The source message is not found.    ";
				System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.OK
					, System.Windows.Forms.MessageBoxIcon.Asterisk);
			}

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 原電子メールから再読み込みを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailReloadFromSource_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// 選択している原メールメッセージファイルに従って
			// キャッシュファイルと MDB データをつくりなおす。

			int i;
			// Rebuilds cache files and database rows from each selected message's source file,
			// filing them under the current folder. It then refreshes the list, keeping the
			// selection, and the preview. Messages without a source file are skipped silently.
			MessageListViewItemTag tag;
			for (i = 0; i < this.listViewMessage.SelectedItems.Count; i++)
			{
				tag = (MessageListViewItemTag)this.listViewMessage.SelectedItems[i].Tag;
				Guid id = tag.MessageDataId;
				if (AppCommon.GetSrcMessageExists(id, true))
				{
					Encoding enc = AppCommon.GetSrcMessageEncoding(id, true);
					if (enc == null)
					{
						enc = AppCommon.CharsetEnc;
					}
					AppCommon.CreateCacheMessage(id, true, enc);
					AppCommon.SetupMdbDataFromSrcMessage(id, true, enc, this._currentNodeId);
				}
			}

			this.setupMessageListView(true);
			this.displayCurrentMessage();

			this.setupMenu();
			this.setupControlsForCurrentEdition();
			this.setupStatusBar();

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 開封状態にするを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailOpened_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			this.changeOpendSelectedMessage(true);
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 未開封状態にするを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailUnopened_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			this.changeOpendSelectedMessage(false);
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 添付ファイルを開くを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailOpenAttachment_Click(object sender, System.EventArgs e)
		{
			// 選択されている項目を探す
			if (this.listViewPartMessage.SelectedItems.Count == 0)
			{
				string message;
				message = "There is not a selected file.    ";
				System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.OK
					, System.Windows.Forms.MessageBoxIcon.Asterisk);
				return;
			}

			// 添付ファイルを開く
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			int i;
			// Each selected part is opened through AppCommon.OpenAttachment for the message on
			// display, identified by _currentMessageDataId.
			for (i = 0; i < this.listViewPartMessage.SelectedItems.Count; i++)
			{
				// パート情報
				AppPartMessageListViewItemTag tag =
					(AppPartMessageListViewItemTag)
					this.listViewPartMessage.SelectedItems[i].Tag;

				AppCommon.OpenAttachment(this._currentMessageDataId, true, tag);
			}
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 添付ファイルを保存を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailSaveAttachment_Click(object sender, System.EventArgs e)
		{
			// 選択されている項目を探す
			if (this.listViewPartMessage.SelectedItems.Count == 0)
			{
				string message;
				message = "There is not a selected file.    ";
				System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.OK
					, System.Windows.Forms.MessageBoxIcon.Asterisk);
				return;
			}

			// 添付ファイルを保存する
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			int i;
			// Each selected part is saved through AppCommon.SaveAttachment for the message on
			// display.
			for (i = 0; i < this.listViewPartMessage.SelectedItems.Count; i++)
			{
				// パート情報
				AppPartMessageListViewItemTag tag =
					(AppPartMessageListViewItemTag)
					this.listViewPartMessage.SelectedItems[i].Tag;

				// 添付ファイルを保存する
				AppCommon.SaveAttachment(this._currentMessageDataId, true, tag);
			}

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 添付ファイルを削除を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailDeleteAttachment_Click(object sender, System.EventArgs e)
		{
			this.deleteSelectedAttachment();
		}

		/// <summary>
		/// 添付メッセージを展開を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailDevelopAttachedMessage_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// 削除を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuMailDelete_Click(object sender, System.EventArgs e)
		{
			if (this.listViewMessage.SelectedIndices.Count == 0) { return; }

			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			// The first selected index is kept, so after deletion and a full reload the selection
			// lands on the same position, clamped to the end. Example: deleting items 3 and 4 out
			// of 6 selects what is now item 3.
			int selectedIndex = this.listViewMessage.SelectedItems[0].Index;
			this.deleteSelectedMessage(true, true);

			// 表示を更新する
			AppCommon.DbExDataMd1.Clear();
			AppCommon.DbExDataMd1.Refill();
			AppCommon.DbExDataMd2.Clear();
			AppCommon.DbExDataMd2.Refill();
			this.setupMessageListView(false);
			this.setupMessageListViewSelectedIndex(selectedIndex);
			this.displayCurrentMessage();
			this.setupMenu();
			this.setupControlsForCurrentEdition();
			this.setupStatusBar();
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// 受送信情報設定を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuToolSetup_Click(object sender, System.EventArgs e)
		{
			FormDlgSetup dlg = new FormDlgSetup();
			dlg.ShowDialog(this);

			// Copies the values now held in AppCommon into the POP and SMTP objects, so the next
			// transfer uses them.
			this._pop.Server = AppCommon.PopServer;
			this._pop.UserId = AppCommon.PopUserId;
			this._pop.Password = AppCommon.PopPassword;
			this._smtp.Server = AppCommon.SmtpServer;
		}

		/// <summary>
		/// アドレス帳を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuToolAddressBook_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// ダイアルアップ接続を開始を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuToolBeginDialup_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// ダイアルアップを終了を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuToolEndDialup_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Readme を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuHelpReadme_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The readme opens with its associated program; any failure to start it is
				// reported as a missing file.
				Process.Start(Application.StartupPath + @"\Readme_En.txt");
			}
			catch
			{
				string message;
				message = "Readme file is not found.    ";
				System.Windows.Forms.MessageBox.Show(
					message, "Confirmation"
					, System.Windows.Forms.MessageBoxButtons.OK
					, System.Windows.Forms.MessageBoxIcon.Asterisk);
			}
		}

		/// <summary>
		/// 最新版の確認を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuHelpUpdateCheck_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// ホームページを選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuHelpWebsite_Click(object sender, System.EventArgs e)
		{
			try
			{
				System.Diagnostics.Process.Start("http://www.mail-manager.example/en/");
			}
			catch
			{
			}
		}

		/// <summary>
		/// バージョン情報を選択したで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void menuHelpAbout_Click(object sender, System.EventArgs e)
		{
			FormDlgAbout AboutDlg = new FormDlgAbout();
			AboutDlg.ShowDialog(this);
		}

		/// <summary>
		/// ツールストリップバー上でボタンをクリックしたで発生します。
		/// </summary>
		//インターフェイス メソッド
		private void toolStrip1_ItemClicked(
			object sender, System.Windows.Forms.ToolStripItemClickedEventArgs e)
		{
			string dataPath = AppCommon.DataFileName;

			// Update to the child controls in the ToolStrip.
			this.toolStrip1.Update();

			// Dispatches by position in toolStrip1: 0 New, 1 Reply, 2 Forward, 3 the separator
			// with no action, 4 Send and Receive, 5 Receive, 6 Send, 7 Address Book. Reordering
			// the strip changes which action a button triggers.
			switch (this.toolStrip1.Items.IndexOf(e.ClickedItem))
			{
				case 0:
					this.menuMailNew_Click(null, null);
					break;
				case 1:
					this.menuMailRe_Click(null, null);
					break;
				case 2:
					this.menuMailFw_Click(null, null);
					break;
				case 4:
					this.menuMailSR_Click(null, null);
					break;
				case 5:
					this.menuMailReceive_Click(null, null);
					break;
				case 6:
					this.menuMailSend_Click(null, null);
					break;
				case 7:
					this.menuToolAddressBook_Click(null, null);
					break;
			}
		}

		/// <summary>
		/// アイテムのドラッグを開始したで発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void treeView1_ItemDrag(
			object sender, System.Windows.Forms.ItemDragEventArgs e)
		{
			TreeNode tn = (TreeNode)e.Item;

			// Tag読み出し
			TreeNodeTag tag = (TreeNodeTag)tn.Tag;
			// System folders cannot be dragged. User folders start a drag carrying the TreeNode
			// itself, allowing copy or move.
			if (tag.NodeName != "")
			{
				return;
			}

			this.treeView1.DoDragDrop(
				e.Item, System.Windows.Forms.DragDropEffects.Copy
				| System.Windows.Forms.DragDropEffects.Move);
		}

		/// <summary>
		/// マウスポインタがコントロールの境界から離れるときに発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void treeView1_DragLeave(object sender, System.EventArgs e)
		{
			// Restores the normal colors of the node highlighted during the drag.
			if (this._currentDragOverNode != null)
			{
				this._currentDragOverNode.BackColor = SystemColors.Window;
				this._currentDragOverNode.ForeColor = SystemColors.WindowText;
				this._currentDragOverNode = null;
			}
		}

		/// <summary>
		/// ドラッグ アンド ドロップ操作が進行中で、
		/// マウス ポインタがコントロールの境界内を移動したときに発生します。
		/// </summary>
		private void treeView1_DragOver(object sender,
			System.Windows.Forms.DragEventArgs e)
		{
			// Ctrl キーでコピーと移動の切り替え
			if (e.KeyState == 9)
			{
				// KeyState 9 is the left mouse button (1) plus Ctrl (8), which selects copy. Any
				// other state, including Ctrl with a different button, means move.
				e.Effect = DragDropEffects.Copy;
			}
			else
			{
				e.Effect = DragDropEffects.Move;
			}

			// オーバーしているノードを探す
			TreeView tv = (TreeView)sender;
			// The drag coordinates are in screen space and are converted to the tree's client
			// space before hit-testing.
			TreeNode tn = tv.GetNodeAt(
				tv.PointToClient(new Point(e.X, e.Y)));
			if (tn != null)
			{
				if (this._currentDragOverNode == tn)
				{
					// ノードに1秒以上滞在すると展開する
					if (1 < (DateTime.Now.Ticks - this._currentNodeEnterTicks) / 10000000)
					{
						// Ticks are 100 ns, so there are 10,000,000 per second. With integer
						// division and a strict comparison, the node expands once the pointer has
						// rested at least 2 whole seconds: at 1.9 s the quotient is 1, at 2.0 s it
						// is 2.
						tn.Expand();
					}
				}
				else
				{
					// Entering a different node restarts the timer and moves the highlight off the
					// previous node.
					this._currentNodeEnterTicks = DateTime.Now.Ticks;
					if (this._currentDragOverNode != null)
					{
						this._currentDragOverNode.BackColor = SystemColors.Window;
						this._currentDragOverNode.ForeColor = SystemColors.WindowText;
					}
					tn.BackColor = SystemColors.Highlight;
					tn.ForeColor = SystemColors.HighlightText;
				}
			}
			else if (this._currentDragOverNode != null)
			{
				this._currentDragOverNode.BackColor = SystemColors.Window;
				this._currentDragOverNode.ForeColor = SystemColors.WindowText;
			}
			// Stored even when null, so DragLeave and DragDrop know which highlight to clear.
			this._currentDragOverNode = tn;
		}

		/// <summary>
		/// ドラッグされたアイテムがコントロールの境界内でドロップされたときに発生します。
		/// </summary>
		private void treeView1_DragDrop(object sender,
			System.Windows.Forms.DragEventArgs e)
		{
			// ドロップされたノードを探す
			TreeView tv = (TreeView)sender;
			// Drops outside any node are ignored.
			TreeNode tn = tv.GetNodeAt(
				tv.PointToClient(new Point(e.X, e.Y)));
			if (tn == null)
			{
				return;
			}

			// 砂時計にする
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// ノードを移動する
			if (e.Data.GetDataPresent(typeof(TreeNode)))
			{
				TreeNode recvTreeNode = (TreeNode)e.Data.GetData(
														typeof(TreeNode));
				// Dropping a folder onto itself or onto one of its own descendants does nothing.
				if (recvTreeNode != tn)
				{
					// ドロップ先がドラッグしたノードの配下でなければ
					if (this.getNodeRelationEnabled(recvTreeNode, tn) == false)
					{
						// ドラッグしたノードを複製する
						TreeNode cloneTreeNode = (TreeNode)recvTreeNode.Clone();

						// For a copy, the clone gets fresh ids throughout before messages are
						// copied folder by folder, so the original and the copy hold separate
						// messages. For a move, the clone shares the original's tags and ids, so
						// its messages come along without database changes.
						if (e.Effect == DragDropEffects.Copy)
						{
							// 新しいノードIDを作る
							this.renewNodeId(cloneTreeNode, true);

							// コピー先にメールを複製する
							this.copyMessagesInNode(
								recvTreeNode, cloneTreeNode, true, false);
							AppCommon.DbExDataMd1.Update();
							AppCommon.DbExDataMd2.Update();
						}

						// ノードを作り直す
						TreeNodeTag tag = (TreeNodeTag)cloneTreeNode.Tag;
						// The name is made unique among the target's children unless the folder is
						// dropped back onto its current parent.
						if (recvTreeNode.Parent != tn)
						{
							tag.NodeText = this.getNodeUniqueText(
																	tn.Nodes, tag.NodeText);
						}
						cloneTreeNode.Tag = tag;
						cloneTreeNode.Text = tag.NodeText;

						// ドロップノードの下に加える
						tn.Nodes.Add(cloneTreeNode);
						tn.Expand();

						// 移動なら元を消す
						if (e.Effect == DragDropEffects.Move)
						{
							// The original is removed only after the clone is in place.
							recvTreeNode.Remove();
						}

						// 新しいノードを選択状態にする
						tv.SelectedNode = cloneTreeNode;
					}
				}
			}
			else if (e.Data.GetDataPresent(
										typeof(ListViewItem)))
			{
				// データベースを作る
				AwDbData adb = new AwDbData(AppCommon.DataFileName);

				// リストをドラッグした
				ListViewItem lvi = (ListViewItem)e.Data.GetData(
									typeof(ListViewItem));
				// Every item selected in the source list is moved or copied, not only the one that
				// was dragged.
				ListView.SelectedListViewItemCollection selectedItems =
						lvi.ListView.SelectedItems;

				// 選択した数だけ移動または複製する
				int i;
				for (i = 0; i < selectedItems.Count; i++)
				{
					MessageListViewItemTag tag;
					tag = (MessageListViewItemTag)selectedItems[i].Tag;
					if (e.Effect == DragDropEffects.Move)
					{
						// 移動
						this.moveMessage(tag.MessageDataId, tn, false);
					}
					else
					{
						// 複製
						this.copyMessage(tag.MessageDataId, tn, false);
					}
				}
				// Rows were edited with update false inside the loop and are committed here
				// together.
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();

				// リストビューを更新する
				{
					// Only md1tbl is reloaded here; the list is rebuilt from it and its first item
					// selected.
					AppCommon.DbExDataMd1.Clear();
					AppCommon.DbExDataMd1.Refill();
					this.setupMessageListView(false);
					this.setupMessageListViewSelectedIndex(0);
					this.displayCurrentMessage();
					this.setupMenu();
					this.setupControlsForCurrentEdition();
					this.setupStatusBar();
				}
			}

			// リフレッシュ
			if (this._currentDragOverNode != null)
			{
				this._currentDragOverNode.BackColor = SystemColors.Window;
				this._currentDragOverNode.ForeColor = SystemColors.WindowText;
			}

			// TreeViewを保存する
			this.saveTreeView();

			// 砂時計を戻す
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// ツリービュー ノードを選択したときに発生します。
		/// </summary>
		//インターフェイス メソッド
		private void treeView1_AfterSelect(
			object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			System.Windows.Forms.Cursor.Current =
				System.Windows.Forms.Cursors.WaitCursor;
			// Repaints the tree so the new selection shows before the slower list rebuild.
			this.treeView1.Update();

			// Tag読み出し
			TreeNodeTag tag = (TreeNodeTag)e.Node.Tag;

			// ノード名を編集できなくする
			this.treeView1.LabelEdit = false;

			this.setupMessageListView(false);
			this.setupMessageListViewSelectedIndex(0);
			this.displayCurrentMessage();
			this.setupMenu();
			this.setupControlsForCurrentEdition();
			this.setupStatusBar();

			// _currentNodeId changes only after the refresh. It is the value the send and receive
			// threads compare against and the one saved at closing.
			this._currentNodeId = tag.NodeId;

			Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// ツリービュー ノードが折り畳まれたときに発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void treeView1_AfterCollapse(
			object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// tag 読み出し
			TreeNodeTag tag = (TreeNodeTag)e.Node.Tag;

			// タグの内容を更新する
			tag.NodeExpanded = false;

			// ノードにタグを書き戻す
			e.Node.Tag = tag;

			// ツリーを保存する
			this.saveTreeView();
		}

		/// <summary>
		/// ツリービュー ノードが展開したときに発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void treeView1_AfterExpand(
			object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// tag 読み出し
			TreeNodeTag tag = (TreeNodeTag)e.Node.Tag;

			// タグの内容を更新する
			tag.NodeExpanded = true;

			// ノードにタグを書き戻す
			e.Node.Tag = tag;

			// ツリーを保存する
			this.saveTreeView();
		}

		/// <summary>
		/// ツリービューでキーが押下された時に発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void treeView1_KeyDown(object sender,
			System.Windows.Forms.KeyEventArgs e)
		{
			// Delete in the tree runs the same path as Folder > Delete.
			if (e.KeyCode == Keys.Delete)
			{
				this.menuFolderDelete_Click(null, null);
			}
		}

		/// <summary>
		/// ツリービュー ノードのラベルの編集が終了した時に発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void treeView1_AfterLabelEdit(
			object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
		{
			// Label is null when the edit ends without a change. A new name already used by a
			// sibling, including the node's own current text, cancels the edit. Accepted names are
			// copied into the tag, so they are written into the tree XML.
			if (e.Label != null)
			{
				TreeNodeCollection tnc = getNodeBelongCollection(e.Node);
				int count = getNodeCount(tnc, e.Label);
				if (0 < count)
				{
					e.CancelEdit = true;
				}
				else
				{
					e.Node.Text = e.Label;
					// Tag書き込み
					TreeNodeTag tag = (TreeNodeTag)e.Node.Tag;
					tag.NodeText = e.Label;
					e.Node.Tag = tag;
				}
			}
			this.setupStatusBar();		// ステータスバーを編集する
			this.saveTreeView();
		}

		/// <summary>
		/// ツリービュー上でマウスを押下したら発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void treeView1_MouseDown(object sender,
			System.Windows.Forms.MouseEventArgs e)
		{
			// マウスの下のノードを探す
			TreeView tv = (TreeView)sender;
			// A click on an unselected node only selects it. A click on the already selected user
			// folder turns label editing on, which lets the TreeView start an in-place rename.
			// System folders keep label editing off.
			TreeNode tn = tv.GetNodeAt(new Point(e.X, e.Y));
			if (tn == null)
			{
				return;
			}
			if (tv.SelectedNode != tn)
			{
				tv.SelectedNode = tn;
				return;
			}

			// Tag読み出し
			TreeNodeTag tag = (TreeNodeTag)tn.Tag;
			if (tag.NodeName != "")
			{
				treeView1.LabelEdit = false;
				return;
			}

			this.treeView1.LabelEdit = true;
		}

		/// <summary>
		/// メール一覧でアイテムのドラッグを開始したら発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void listViewMessage_ItemDrag(
			object sender, System.Windows.Forms.ItemDragEventArgs e)
		{
			// Drags the ListViewItem. treeView1_DragDrop reads its ListView to act on the whole
			// selection.
			this.listViewMessage.DoDragDrop(
				e.Item, DragDropEffects.Copy | DragDropEffects.Move);
		}

		/// <summary>
		/// メール一覧でキーが押下されたときに発生します。
		/// </summary>
		//インターフェイス メソッド
		private void listViewMessage_KeyDown(
			object sender, System.Windows.Forms.KeyEventArgs e)
		{
			switch (e.KeyCode)
			{
				// Delete removes the selection as the menu command does, and Ctrl+A selects every
				// item.
				case Keys.Delete:
					this.menuMailDelete_Click(null, null);
					break;
				case Keys.A:
					if (e.Control)
					{
						for (int i = 0; i < this.listViewMessage.Items.Count; i++)
						{
							this.listViewMessage.Items[i].Selected = true;
						}
					}
					break;
			}
		}

		/// <summary>
		/// メール一覧でダブルクリックしたら発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void listViewMessage_DoubleClick(object sender, System.EventArgs e)
		{
			// Marks the selection opened, then opens the editor for the editable ones;
			// non-editable messages are only marked opened.
			this.menuMailOpened_Click(null, null);		// メールを開封にする
			this.menuMailEdit_Click(null, null);		// メールを編集する
		}

		/// <summary>
		/// メール一覧の選択が変わると発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void listViewMessage_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// メッセージ表示
			this.displayCurrentMessage();
			// メニューを表示する
			this.setupMenu();
			// メニューのグレイ表示
			this.setupControlsForCurrentEdition();
			// ステータスバー
			this.setupStatusBar();
		}

		/// <summary>
		/// メール一覧で、コラムをクリックすると発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void listViewMessage_ColumnClick(
			object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
		}

		/// <summary>
		/// 添付ファイル一覧の選択が変わると発生します。
		/// </summary>
		//インターフェイス メソッド
		private void listViewPartMessage_SelectedIndexChanged(
			object sender, System.EventArgs e)
		{
			// メニューグレイ
			this.setupMenu();
			this.setupControlsForCurrentEdition();
		}

		/// <summary>
		/// 添付ファイル一覧で、ダブルクリックすると発生します。
		/// </summary>
		//インターフェイス メソッド
		private void listViewPartMessage_DoubleClick(object sender, System.EventArgs e)
		{
			this.menuMailOpenAttachment_Click(null, null);		// 添付ファイルを開く
		}

		/// <summary>
		/// 添付ファイル一覧で、キーを押下されると発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void listViewPartMessage_KeyDown(
			object sender, System.Windows.Forms.KeyEventArgs e)
		{
			switch (e.KeyCode)
			{
				case Keys.Delete:
					this.menuMailDeleteAttachment_Click(null, null);	// 添付ファイルを削除
					break;
			}
		}

		/// <summary>
		/// 添付ファイル一覧からフォーカスが外れた時に発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void listViewPartMessage_Leave(object sender, System.EventArgs e)
		{
			// Leaving the attachment list disables the attachment menu items, because setupMenu
			// requires the list to have focus.
			this.setupMenu();
			this.setupControlsForCurrentEdition();
		}

		/// <summary>
		/// 本文中のリンクがクリックされたら発生します。
		/// </summary>
		/// <remarks>インターフェイス メソッド</remarks>
		private void richDisplayText_LinkClicked(
			object sender, System.Windows.Forms.LinkClickedEventArgs e)
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			// メールリンクならメール作成
			if (e.LinkText.StartsWith("mailto:"))
			{
				// A mailto: link opens a new message addressed to the text after the
				// seven-character prefix.
				FormMailEdit fme = new FormMailEdit();
				fme.To = e.LinkText.Substring(7);
				fme.Show();

			}
			else
			{
				try
				{
					string linkText = e.LinkText;
					if (linkText.StartsWith("www.", StringComparison.OrdinalIgnoreCase))
					{
						linkText = "http://" + linkText;
					}
					Uri linkUri;
					if (Uri.TryCreate(linkText, UriKind.Absolute, out linkUri)
						&& (linkUri.Scheme == Uri.UriSchemeHttp
						|| linkUri.Scheme == Uri.UriSchemeHttps
						|| linkUri.Scheme == Uri.UriSchemeFtp))
					{
						Process.Start(linkUri.AbsoluteUri);
					}
				}
				catch
				{
				}
			}

			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}
	}
}
