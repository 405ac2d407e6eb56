/*
 * Edits one mail message: the form loads a stored source message as-is, as a reply or as a
 * forward, lets the user change addresses, subject, body and attachments, and writes the result
 * back when it closes. Load fills the controls, snapshots them for change detection and builds the
 * menus, with edition limits applied after every menu rebuild. Attachments are list items whose
 * tags name encoded content in a part cache, and createMessage rebuilds the message from those
 * tags. Closing writes the message file, rebuilds its cache and updates the in-memory table, in
 * that order, all keyed by _messageDataId.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;

using System.Text;
using Telsano.IO;
using Telsano.Mail;
using Telsano.Text;
using Telsano.Utility;

namespace MailMgr
{
	/// <summary>
	/// Summary description for FormMailEdit.
	/// </summary>
	public class FormMailEdit : System.Windows.Forms.Form
	{

		// CrLf string
		private const string CRLF = "\r\n";


		/// <summary>
		/// Id the message was loaded from; setupMessage fills it only for a reply or forward, when
		/// _messageDataId moves on to a fresh id for the copy.
		/// </summary>
		System.Guid _originalMessageDataId = System.Guid.Empty;

		/// <summary>
		/// Id under which the message is read in setupMessage and written by createMessage and the
		/// closing handler; every cache, file and table lookup in this form keys on it.
		/// </summary>
		System.Guid		_messageDataId = System.Guid.Empty;
		/// <summary>
		/// Target folder node; Guid.Empty means no folder has been chosen yet, which makes the
		/// closing handler ask about saving to Draft. The save commands set it to Send or Draft.
		/// </summary>
		System.Guid		_messageNodeId = System.Guid.Empty;
		/// <summary>
		/// Selects how setupMessage turns the source message into editor content: as-is (Normal),
		/// as a reply (Re) or as a forward (Fw).
		/// </summary>
		AppMessageType _messageType = AppMessageType.Normal;

		/// <summary>
		/// Threading headers copied into the outgoing message by createMessage; setupMessage fills
		/// them only for a reply and clears them for the other types.
		/// </summary>
		string _in_Reply_To = "";
		string _references = "";

		/// <summary>
		/// Snapshot of the editable fields, taken in the Load handler after the message is loaded;
		/// getStateMessageChanged compares the current control text against these.
		/// </summary>
		string _oldTo = "";
		string _oldCc = "";
		string _oldBcc = "";
		string _oldSubject = "";
		string _oldDisplayText = "";
		/// <summary>
		/// Attachment edits are not covered by the text snapshot, so adding or removing an
		/// attachment sets this flag instead; nothing clears it.
		/// </summary>
		bool _attachmentChanged = false;

		/// <summary>
		/// Set by the Send and Draft commands just before Close, so the closing handler saves
		/// without asking whether to save.
		/// </summary>
		bool _saveButtonPushed = false;

		private System.Windows.Forms.Label labelSubject;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolBarButton toolBarButton1;
		private System.Windows.Forms.ToolBarButton toolBarButton2;
		private System.Windows.Forms.ToolBarButton toolBarButton3;
		private System.Windows.Forms.ToolBarButton toolBarButton4;
		private System.Windows.Forms.ListView listViewPartMessage;
		private System.Windows.Forms.TextBox textCc;
		private System.Windows.Forms.TextBox textBcc;
		private System.Windows.Forms.TextBox textTo;
		private System.Windows.Forms.TextBox textSubject;
		private System.Windows.Forms.RichTextBox richDisplayText;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.ImageList imageListToolBar;
		private System.Windows.Forms.ImageList imageListPartMessage;
		private System.Windows.Forms.Button buttonTo;
		private System.Windows.Forms.Button buttonCc;
		private System.Windows.Forms.Button buttonBcc;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuFile;
		private System.Windows.Forms.MenuItem menuMail;
		private System.Windows.Forms.MenuItem menuFileClose;
		private System.Windows.Forms.MenuItem menuMailSaveSend;
		private System.Windows.Forms.MenuItem menuMailSaveDraft;
		private System.Windows.Forms.MenuItem menuMailAttachFiles;
		private System.Windows.Forms.MenuItem menuMailLine1;
		private System.Windows.Forms.MenuItem menuMailSgn;
		private System.Windows.Forms.MenuItem menuMailLine2;
		private System.Windows.Forms.MenuItem menuMailDeleteAttachment;
		private System.Windows.Forms.MenuItem menuTool;
		private System.Windows.Forms.MenuItem menuToolAddressBook;
		private System.Windows.Forms.MenuItem menuMailSelectedSgn;
		private System.Windows.Forms.MenuItem menuEdit;
		private System.Windows.Forms.MenuItem menuEditUndo;
		private System.Windows.Forms.MenuItem menuEditRedo;
		private System.Windows.Forms.MenuItem menuEditAdjustAll;
		private System.Windows.Forms.MenuItem menuEditAdjustSelected;
		private System.Windows.Forms.MenuItem menuEditAdjustSelectedLfLeave;
		private System.Windows.Forms.MenuItem menuEditAdjustAllLeave;
		private System.Windows.Forms.MenuItem menuEditAdjustAllDelete;
		private System.Windows.Forms.MenuItem menuEditAdjustSelectedLfDelete;
		private System.Windows.Forms.MenuItem menuEditLine1;
		private System.Windows.Forms.ToolBarButton toolBarButton5;
		private System.Windows.Forms.ToolBarButton toolBarButton6;
		private System.Windows.Forms.ToolBarButton toolBarButton7;
		private System.Windows.Forms.MenuItem menuMailOpenAttachment;
		private System.Windows.Forms.MenuItem menuMailSaveAttachment;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Context menus for the body and the attachment list; setupMenu refills both with clones
		/// of the main menu items each time the menu state is refreshed.
		/// </summary>
		private System.Windows.Forms.ContextMenu _cmenuDisplayText = new ContextMenu();
		private System.Windows.Forms.ContextMenu _cmenuAttachmentListView = new ContextMenu();

		// Signature menu
		string[] _sgnsName;
		/// <summary>
		/// Parallel arrays filled from AppCommon.DvSgn in setupMenu: entry i holds the name and
		/// body of row i, and the submenu item at index i inserts body i.
		/// </summary>
		string[] _sgnsBody;
		/// <summary>
		/// Body of the signature at AppCommon.SgnIndex, appended by the plain Add Signature
		/// command; it stays empty while no signature rows exist.
		/// </summary>
		string _sgnBodyStandard = "";
		private MenuItem[] _menuMailSgnsSelectSub;


		/// <summary>
		/// Constructor
		/// </summary>
		public FormMailEdit()
		{
			//
			// Required designer code
			//
			InitializeComponent();

			// Setup values.
			_messageDataId = System.Guid.NewGuid();
			// A form opened this way starts as a new message: it gets a fresh id, has no source
			// file and no folder node, so closing it with changes asks whether to save it to
			// Draft.
			_messageNodeId = System.Guid.Empty;
			_messageType = AppMessageType.Normal;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="srcId">Source data id.</param>
		public FormMailEdit(System.Guid srcId, System.Guid nodeId, AppMessageType messageType)
		{
			//
			// Required designer code.
			//
			InitializeComponent();

			// Setup values.
			if (srcId == Guid.Empty)
			{
				// An empty source id is replaced by a new one, so a caller can pass Guid.Empty to
				// start a message while still choosing the node and type.
				srcId = System.Guid.NewGuid();
			}
			_messageDataId = srcId;
			_messageNodeId = nodeId;
			_messageType = messageType;
		}

		/// <summary>
		/// Source data id.
		/// </summary>
		public Guid SrcId
		{
			get { return _messageDataId;  }
			set { _messageDataId = value; }
		}

		/// <summary>
		/// To-string.
		/// </summary>
		public string To
		{
			// To, Cc and Bcc pass straight through to their text boxes; values set here are not
			// normalized until the box loses focus or a toolbar button is pressed.
			get { return this.textTo.Text;    }
			set { this.textTo.Text = value; }
		}

		/// <summary>
		/// Cc-string.
		/// </summary>
		public string Cc
		{
			get { return this.textCc.Text;    }
			set { this.textCc.Text = value; }
		}

		/// <summary>
		/// Bcc-string.
		/// </summary>
		public string Bcc
		{
			get { return this.textBcc.Text;    }
			set { this.textBcc.Text = value; }
		}

		#region Methods.

		/// <summary>
		/// Setup the value of the menu.
		/// </summary>
		private void setupMenu()
		{

			// Setup the value of the attachment it is related to.
			bool select;
			// Attachment commands are enabled only while the list itself has focus and at least
			// one item is selected; leaving the list disables them again through the Leave
			// handler.
			if (this.listViewPartMessage.Focused && 0 < this.listViewPartMessage.SelectedItems.Count)
			{
				select = true;
			}
			else
			{
				select = false;
			}

			this.menuMailOpenAttachment.Enabled = select;
			this.menuMailSaveAttachment.Enabled = select;
			this.menuMailDeleteAttachment.Enabled = select;


			// The context menu is rebuilt from clones rather than sharing the main menu items,
			// because a MenuItem can sit in only one menu at a time; with no selection it stays
			// empty.
			this._cmenuAttachmentListView.MenuItems.Clear();
			if (select)
			{
				this._cmenuAttachmentListView.MenuItems.Add(this.menuMailOpenAttachment.CloneMenu());
				this._cmenuAttachmentListView.MenuItems.Add(this.menuMailSaveAttachment.CloneMenu());
				this._cmenuAttachmentListView.MenuItems.Add(this.menuMailDeleteAttachment.CloneMenu());
			}

			// Create the signature menu.
			this.menuMailSelectedSgn.MenuItems.Clear();
			// The signature submenu is rebuilt on every call from the current rows, so signature
			// edits made elsewhere show up the next time the form is activated.
			int sgnCount = AppCommon.DvSgn.Count;
			if (sgnCount == 0)
			{
				this.menuMailSgn.Enabled = false;
				this.menuMailSelectedSgn.Enabled = false;
			}
			else
			{
				this.menuMailSgn.Enabled = true;
				this.menuMailSelectedSgn.Enabled = true;

				this._sgnsName = new string[sgnCount];
				this._sgnsBody = new string[sgnCount];
				this._menuMailSgnsSelectSub = new MenuItem[sgnCount];

				for (int i=0; i < sgnCount; i++)
				{
					this._sgnsName[i] = AppCommon.DvSgn[i]["sgn_name"].ToString();
					this._sgnsBody[i] = AppCommon.DvSgn[i]["sgn_body"].ToString();
					// Only the first ten signatures get an access key, the digits 0 to 9; for
					// example row 3 named Work is shown as Work(&3) and is picked with the 3 key.
					if (i < 10)
					{
						this._menuMailSgnsSelectSub[i] = new MenuItem(this._sgnsName[i] + "(&" + i.ToString() + ")");
					}
					else
					{
						this._menuMailSgnsSelectSub[i] = new MenuItem(this._sgnsName[i]);
					}
					// All submenu items share one handler, which finds the body by the item's
					// Index; AddRange below keeps submenu order equal to array order, so Index i
					// maps to _sgnsBody[i].
					this._menuMailSgnsSelectSub[i].Click += new System.EventHandler(this.menuMailSgnSub_Click);
				}

				this.menuMailSelectedSgn.MenuItems.AddRange(this._menuMailSgnsSelectSub);

				if (0 < sgnCount)
				{
					// The standard signature is chosen by AppCommon.SgnIndex among the rows just
					// read.
					this._sgnBodyStandard = this._sgnsBody[AppCommon.SgnIndex];
				}
			}


			// Text box of body
			this._cmenuDisplayText.MenuItems.Clear();
			// The body context menu holds Undo, Redo, a separator and the two adjust submenus,
			// cloned so that they run the same handlers as the main menu.
			this._cmenuDisplayText.MenuItems.Add(this.menuEditUndo.CloneMenu());
			this._cmenuDisplayText.MenuItems.Add(this.menuEditRedo.CloneMenu());
			this._cmenuDisplayText.MenuItems.Add("-");
			this._cmenuDisplayText.MenuItems.Add(this.menuEditAdjustAll.CloneMenu());
			this._cmenuDisplayText.MenuItems.Add(this.menuEditAdjustSelected.CloneMenu());
		}

		
		/// <summary>
		/// Setup state of controls for currant edition.
		/// </summary>
		private void setupControlStateForCurrentEdition()
		{
			// Edition limits are applied after setupMenu, overriding its enabling of the signature
			// menus; every caller keeps that order. Any edition other than the Professional one
			// loses text adjusting and signatures.
			if (AppValue.EditionName != "Professional Edition")
			{
				this.menuEditAdjustAll.Enabled = false;
				this.menuEditAdjustSelected.Enabled = false;

				this.menuMailSgn.Enabled = false;
				this.menuMailSelectedSgn.Enabled = false;

				// The Light edition also loses the address book, both from the menu and from the
				// To, Cc and Bcc buttons.
				if (AppValue.EditionName == "Light Edition")
				{
					this.menuToolAddressBook.Enabled = false;
					this.buttonTo.Enabled = false;
					this.buttonCc.Enabled = false;
					this.buttonBcc.Enabled = false;
				}
			}
		}		


		/// <summary>
		/// Setup message.
		/// </summary>
		private void setupMessage()
		{

			string originalMessageBodyText = "";


			// The source message's own encoding is preferred; when none is found, the application
			// charset is used both for building the cache and for reading it.
			Encoding srcCharsetEnc = AppCommon.GetSrcMessageEncoding(_messageDataId, true);
			if (srcCharsetEnc == null)
			{
				srcCharsetEnc = AppCommon.CharsetEnc;
			}
			
			// The cache is built only when it is missing, so an existing cache is read as it is.
			if (AppCommon.GetSrcMessageCacheExists(_messageDataId, true) == false)
			{
				AppCommon.CreateCacheMessage(
					_messageDataId,
					true,
					srcCharsetEnc
					);
			}


			// The whole cached message is read as text and parsed once; every case below draws on
			// the same parsed header and body.
			string srcMessageData = AwFileProcessing.ReadText(AppCommon.GetSrcMessageCachePath(_messageDataId, true), srcCharsetEnc);

			// Read the message into the message object.
			AwMessageRead messageRead = new AwMessageRead(srcMessageData, srcCharsetEnc);

			// Each case fills all five editing fields and both threading fields from the parsed
			// message.
			switch (_messageType)
			{
				case AppMessageType.Normal :
					this.textTo.Text = messageRead.Header.To;
					this.textCc.Text = messageRead.Header.Cc;
					this.textBcc.Text = messageRead.Header.Bcc;
					this.textSubject.Text = messageRead.Header.Subject;
					this.richDisplayText.Text = messageRead.Body.DisplayText;

					this._in_Reply_To = "";
					this._references = "";
					break;
				case AppMessageType.Re :
					// A reply goes to Reply-To when the original has one, otherwise to From; Cc
					// and Bcc start empty.
					if (messageRead.Header.Reply_To != "")
					{
						this.textTo.Text = messageRead.Header.Reply_To;
					}
					else
					{
						this.textTo.Text = messageRead.Header.From;
					}
					this.textCc.Text = "";
					this.textBcc.Text = "";
					// The Re: prefix is added only when the subject does not already start with
					// it, compared case-insensitively, so replying to 'RE: Plan' keeps 'RE: Plan'
					// while 'Plan' becomes 'Re: Plan'.
					if (messageRead.Header.Subject.ToLower().StartsWith("re:") == false)
					{
						this.textSubject.Text = "Re: " + messageRead.Header.Subject;
					}
					else
					{
						this.textSubject.Text = messageRead.Header.Subject;
					}

					originalMessageBodyText = "";
					originalMessageBodyText += FormMailEdit.CRLF;
					originalMessageBodyText += "------------------ Original Message Start ------------------\r\n";
					originalMessageBodyText += "Date:    " + messageRead.Header.Date + FormMailEdit.CRLF;
					originalMessageBodyText += "From:    " + messageRead.Header.From + FormMailEdit.CRLF;
					originalMessageBodyText += "To:      " + messageRead.Header.To +  FormMailEdit.CRLF;
					if (messageRead.Header.Cc != "")
					{
						originalMessageBodyText += "Cc:      " + messageRead.Header.Cc +  FormMailEdit.CRLF;
					}
					originalMessageBodyText += "Subject: " + messageRead.Header.Subject +  FormMailEdit.CRLF;
					originalMessageBodyText += "---------\r\n";
					// The original body is quoted line by line: each CR LF pair is first reduced
					// to a lone CR, so both pairs and bare CRs act as breaks, and then every piece
					// gets a leading '>'. For example, a body of 'a', CR LF, 'b' becomes '>a' and
					// '>b', each ending in CR LF.
					string[] texts = messageRead.Body.DisplayText.Replace(FormMailEdit.CRLF, "\r").Split(new Char[] {'\r'});
					for (int i=0; i < texts.Length; i++)
					{
						originalMessageBodyText += ">" + texts[i] + FormMailEdit.CRLF;
					}
					originalMessageBodyText += "------------------- Original Message End -------------------";
					this.richDisplayText.Text = originalMessageBodyText;

					// The reply points back at the original's Message-ID; References keeps only
					// the last id of the original References plus that Message-ID.
					this._in_Reply_To = messageRead.Header.Message_Id;
					if (messageRead.Header.References != "")
					{
						string[] references = messageRead.Header.References.Trim().Split(new Char[]{' '});
						// Example: References '<a> <b>' and Message-ID '<c>' give '<b> <c>'; with
						// no References the result is just '<c>'.
						this._references = references[references.Length - 1]
							+ " " + messageRead.Header.Message_Id;
					}
					else
					{
						this._references = messageRead.Header.Message_Id;
					}

					break;
				case AppMessageType.Fw :
					this.textTo.Text = "";
					this.textCc.Text = "";
					this.textBcc.Text = "";
					if (messageRead.Header.Subject.ToLower().StartsWith("fw:") == false)
					{
						this.textSubject.Text = "Fw: " + messageRead.Header.Subject;
					}
					else
					{
						this.textSubject.Text = messageRead.Header.Subject;
					}
					
					originalMessageBodyText = "";
					originalMessageBodyText += FormMailEdit.CRLF;
					originalMessageBodyText += "------------------ Original Message Start ------------------\r\n";
					originalMessageBodyText += "Date:    " + messageRead.Header.Date + FormMailEdit.CRLF;
					originalMessageBodyText += "From:    " + messageRead.Header.From + FormMailEdit.CRLF;
					originalMessageBodyText += "To:      " + messageRead.Header.To +  FormMailEdit.CRLF;
					if (messageRead.Header.Cc != "")
					{
						originalMessageBodyText += "Cc:      " + messageRead.Header.Cc +  FormMailEdit.CRLF;
					}
					originalMessageBodyText += "Subject: " + messageRead.Header.Subject +  FormMailEdit.CRLF;
					originalMessageBodyText += "---------\r\n";
					// A forward includes the original body unquoted, between the same start and
					// end markers used for a reply, and it starts with no recipients or threading
					// headers.
					originalMessageBodyText += messageRead.Body.DisplayText + FormMailEdit.CRLF;
					originalMessageBodyText += "------------------- Original Message End -------------------";

					this.richDisplayText.Text = originalMessageBodyText;

					this._in_Reply_To = "";
					this._references = "";

					break;
			}

			if (_messageType != AppMessageType.Normal)
			{
				// Because the original message will not be modified,
				// assign a new ID to the message for editing a copy.

				this._originalMessageDataId = _messageDataId;
				// From here on _messageDataId names the new copy, so createMessage and the closing
				// handler write a separate message instead of overwriting the source read above.
				this._messageDataId = System.Guid.NewGuid();
			}


			// In the reply case, there are no attachments.
			if (_messageType == AppMessageType.Re)
			{
				// A reply carries no attachments, so its attachment list stays empty; Normal and
				// Fw continue and list each of the original's parts that has a file name.
				return;
			}


			// Load attachment information.
			if (messageRead.Body.PartMessages != null)
			{
				for (int i = 0; i < messageRead.Body.PartMessages.Length; i++)
				{
					// Member object
					if (messageRead.Body.PartMessages[i].Header.Filename != "")
					{
						AppPartMessageListViewItemTag listViewItemTag;
						ListViewItem listViewItem = new ListViewItem();
						
						// Tag
						listViewItemTag = new AppPartMessageListViewItemTag();
						string parameter = messageRead.Body.PartMessages[i].Header.Filename;
						
						// Extension
						string fileExt = System.IO.Path.GetExtension(parameter);
						// Temporary file name
						string filePath = AppCommon.AppWorkSpacePath + "\\dummy" + fileExt;
						
						// Create temporary file
						byte[] dupmmyByte = null;
						// An empty file with the attachment's extension is written in the
						// workspace only so that AwIcon.GetIcon can look up an icon by file type;
						// attachments with the same extension share one dummy path.
						AwFileProcessing.WriteBytes(filePath, dupmmyByte);
						// Setup icon
						imageListPartMessage.Images.Add(AwIcon.GetIcon(filePath));
						
						// Tag
						listViewItemTag.Type = "";
						listViewItemTag.FileName = parameter;
						listViewItemTag.Encoding = messageRead.Body.PartMessages[i].Header.Content_Transfer_Encoding;
						// The part keeps the cache id recorded in its X-MailMgr-PartCacheId
						// header, and createMessage later reads the encoded content from the part
						// cache under this id.
						listViewItemTag.CacheId = messageRead.Body.PartMessages[i].Header.GetFieldValue("X-MailMgr-PartCacheId"); 
						
						
						// Management list
						listViewItem.Text = System.IO.Path.GetFileNameWithoutExtension(listViewItemTag.FileName);
						listViewItem.Tag = listViewItemTag;
						// The icon just added is the last image, so Count - 1 ties this item to
						// it.
						listViewItem.ImageIndex = imageListPartMessage.Images.Count - 1;
						
						listViewPartMessage.Items.Add(listViewItem);
					}
				}
			} // End Of Load attachment information.
		}


		/// <summary>
		/// Add a attachment.
		/// </summary>
		/// <param name="filePath">The file path.</param>
		/// <param name="fileEncodingType">The file encoding type.</param>
		private void addAttachment(string filePath, Telsano.Mail.AwContentTransferEncodingType fileEncodingType)
		{
			// Create an item.
			ListViewItem listViewItem = new ListViewItem();

			// Create a tag.
			AppPartMessageListViewItemTag listViewItemTag = new AppPartMessageListViewItemTag();


			// This stays empty until the file is encoded; an empty filePath adds nothing.
			string attachContent = "";
			// Setup values.
			if (filePath != "")
			{
				// Get the file name.
				string fileName = System.IO.Path.GetFileName(filePath);


				// Setup icon
				try
				{
					// A failure to get an icon is ignored; the item then takes whichever image is
					// currently last in the list.
					imageListPartMessage.Images.Add(AwIcon.GetIcon(filePath));
				}
				catch
				{
				}

				// Obtain the encodeding account of the file.
				try
				{
					// If encoding fails, a notice is shown and the method returns before anything
					// is cached or listed.
					attachContent = AwMessageProcessing.ConvertFileToFoldedEncodedText(filePath, fileEncodingType);
				}
				catch
				{
					string message = "Was not able to add attachment.    ";
					MessageBox.Show(
						message,
						"Confirmation",
						MessageBoxButtons.OK,
						MessageBoxIcon.Information
						);
					return;
				}


				// Cache id from the hash of the encoded content
				string cacheId = AwHash.GetHashString(attachContent, System.Text.Encoding.ASCII);
				// Cache path
				string cachePath = AppCommon.GetSrcMessagePartCachePath(cacheId);
				// Write the encoded content to the cache.
				AwFileProcessing.WriteText(cachePath, System.Text.Encoding.ASCII, attachContent);


				// Setup tag
				listViewItemTag.Type = "";
				listViewItemTag.FileName = fileName;
				// The tag records the transfer-encoding name that createMessage writes into the
				// part header; any type other than Base64 or Quoted-Printable leaves it empty, and
				// createMessage then falls back to AppCommon.AttachmentEncodingType.
				switch (fileEncodingType)
				{
					case Telsano.Mail.AwContentTransferEncodingType.Base64 :
						listViewItemTag.Encoding = "base64";
						break;
					case Telsano.Mail.AwContentTransferEncodingType.Quoted_Printable :
						listViewItemTag.Encoding = "quoted-printable";
						break;
					default :
						listViewItemTag.Encoding = "";
						break;
				}
				// The cache id is a hash of the encoded text, which is written as ASCII, so adding
				// the same file twice with the same encoding yields the same id and writes the
				// same cache path.
				listViewItemTag.CacheId = cacheId;

				// Setup the item.
				listViewItem.Text = System.IO.Path.GetFileNameWithoutExtension(listViewItemTag.FileName);
				listViewItem.Tag = listViewItemTag;
				listViewItem.ImageIndex = imageListPartMessage.Images.Count - 1;

				// Display the item in the list.
				listViewPartMessage.Items.Add(listViewItem);
			}
		}


		/// <summary>
		/// Create a message.
		/// </summary>
		/// <param name="eml">A value to create eml or not.</param>
		private void createMessage(bool eml)
		{
			// Create a message.
			AwMessageWrite message = new AwMessageWrite(
				AppCommon.CharsetEnc, 
				AppCommon.FieldEncodingType,
				AppCommon.ParameterEncodingType,
				AppCommon.ContentTransferEncodingType
				);

			// Time
			DateTime updateTime = DateTime.Now;
			// The 'r' format prints the local time with a fixed GMT suffix; replacing that suffix
			// with the local offset from 'zzz', without its colon, yields for example '...
			// 14:05:00 +0900' for a local offset of +09:00.
			string GMT = updateTime.ToString("r");
			string timeZone = updateTime.ToString("zzz").Replace(":","");
			string dateString = GMT.Replace("GMT", timeZone);

			// From
			string fromString;
			// With both a name and an address, From is '"Name" <address>'; with only an address it
			// is the bare address; without an address it is empty even when a name is set.
			if (AppCommon.FromName != "" && AppCommon.FromAddress != "")
			{
				fromString = "\"" + AppCommon.FromName + "\" <" + AppCommon.FromAddress + ">";
			}
			else if (AppCommon.FromAddress != "")
			{
				fromString = AppCommon.FromAddress;
			}
			else
			{
				fromString = "";
			}

			// Get the domain name from the virtual account.
			string domainName = "";
			// The Message-ID domain comes from the from-address: the part from '@' on, or the
			// whole address with '@' put in front when it has none, or nothing when it is blank.
			// For example, 'local@host' yields '@host' and the id '<guid@host>'.
			int at = AppCommon.FromAddress.IndexOf("@");
			if (0 <= at)
			{
				domainName = AppCommon.FromAddress.Substring(at).Trim();
			}
			else if (AppCommon.FromAddress.Trim() != "")
			{
				domainName = "@" + AppCommon.FromAddress;
			}

			// Message-ID
			string messageId = "<" + System.Guid.NewGuid().ToString() + domainName + ">";

			// Edit the header.
			message.Header.Date = dateString;
			message.Header.From = fromString;
			message.Header.Subject = this.textSubject.Text;
			message.Header.Sender = "";
			message.Header.To = this.textTo.Text;
			message.Header.Cc = this.textCc.Text;
			message.Header.Bcc = this.textBcc.Text;
			message.Header.Reply_To = "";

			// A new Message-ID is made on every call, so each save of the same draft carries a
			// different id.
			message.Header.Message_Id = messageId;
			message.Header.In_Reply_To = _in_Reply_To;
			message.Header.References = _references;

			// The mailer header carries this application's product version; the body below has
			// each LF of the editor text turned into CRLF.
			message.Header.AddField("X-Mailer: MailMgr " + Application.ProductVersion.ToString());


			// Edit the body.
			message.Body.DisplayText = this.richDisplayText.Text.Replace("\n", FormMailEdit.CRLF);

			// Edit the attachment file.
			for (int i=0; i < this.listViewPartMessage.Items.Count; i++)
			{
				// Each list item becomes one part, built from its tag: the headers here, a blank
				// line, then the encoded content read from the part cache.
				string mem = "";

				// Tag
				AppPartMessageListViewItemTag listViewItemTag = (AppPartMessageListViewItemTag)this.listViewPartMessage.Items[i].Tag;

				// Name
				string fileName = listViewItemTag.FileName;

				// Round-trip the file name through the charset.
				byte[] fileNameAsByte = AppCommon.CharsetEnc.GetBytes(fileName);
				// Encoding the name to bytes and back through the charset leaves only characters
				// the charset can carry; what unmappable characters turn into depends on the
				// encoding's fallback.
				fileName = AppCommon.CharsetEnc.GetString(fileNameAsByte);
				// Replace characters that are not allowed in file names.
				fileName = AwFileProcessing.ConvertToAllowedFileName(fileName);


				// Name
				string displayFileName = "name=\"" + fileName + "\"";
				// The name and filename parameters go through the same folding and encoding, so
				// the Content-Type and Content-Disposition headers show the same file name.
				displayFileName = AwMessageProcessing.ConvertToFoldedEncodedParameter(
					displayFileName, 
					AppCommon.CharsetEnc,
					AppCommon.ParameterEncodingType);
				// File name
				string attachFileName = "filename=\"" + fileName + "\"";
				attachFileName	= AwMessageProcessing.ConvertToFoldedEncodedParameter(
					attachFileName, 
					AppCommon.CharsetEnc,
					AppCommon.ParameterEncodingType);

				
				// Each parameter sits on a continuation line that starts with a space.
				mem = "Content-Type: application/octet-stream;\r\n";
				mem += " " + displayFileName + CRLF;
				mem += "Content-Disposition: attachment;\r\n";
				mem += " " + attachFileName + CRLF;

				// The encoding stored in the tag wins. Only a tag without one falls back to the
				// application setting, and a setting other than Base64 or Quoted-Printable stops
				// the whole message with an exception before anything is written.
				if (listViewItemTag.Encoding != null && listViewItemTag.Encoding != "")
				{
					mem += "Content-Transfer-Encoding: " + listViewItemTag.Encoding;
				}
				else
				{
					switch (AppCommon.AttachmentEncodingType)
					{
						case Telsano.Mail.AwContentTransferEncodingType.Base64 :
							mem += "Content-Transfer-Encoding: base64";
							break;
						case Telsano.Mail.AwContentTransferEncodingType.Quoted_Printable :
							mem += "Content-Transfer-Encoding: quoted-printable";
							break;
						default :
							throw new Exception("Please select Base64 or Quoted-Printable.    ");
					}
				}

				// Cache path
				string cachePath = AppCommon.GetSrcMessagePartCachePath(listViewItemTag.CacheId);
				// Read the encoded content from the cache.
				string attachMessage = AwFileProcessing.ReadText(cachePath, AppCommon.CharsetEnc);

				// The last header line has no line break of its own, so the CRLF pair supplies its
				// end and the blank line that separates the part headers from the content.
				message.Body.AddPartMessage(mem + "\r\n\r\n" + attachMessage);
			}

			// Save the message to the file.
			string filePath = AppCommon.GetSrcMessagePath(_messageDataId, eml);
			// The message is written to the path for this id; the eml flag picks the path, true
			// from the closing handler and false from the open and save attachment commands.
			AwFileProcessing.WriteText(filePath, AppCommon.CharsetEnc, message.GetMessage());

			// Dispose the object.
			message = null;
		}


		/// <summary>
		/// Get a state whether the message was changed or not.
		/// </summary>
		/// <returns>A state whether the message was changed or not.</returns>
		private bool getStateMessageChanged()
		{
			// Any difference in the five text fields, or any attachment change, counts as a
			// change; the checks stop at the first difference found.
			if (_oldTo != this.textTo.Text)
			{
				return true;
			}

			if (_oldCc != this.textCc.Text)
			{
				return true;
			}

			if (_oldBcc != this.textBcc.Text)
			{
				return true;
			}

			if (_oldSubject != this.textSubject.Text)
			{
				return true;
			}

			if (_oldDisplayText != this.richDisplayText.Text)
			{
				return true;
			}

			if (_attachmentChanged)
			{
				return true;
			}

			return false;
		}



		/// <summary>
		/// Show the address book form.
		/// </summary>
		/// <param name="flagNum">A number for operating the form.</param>
		private void showAddressBook(int flagNum)
		{
			// One address book window is used: when one exists it is refreshed and brought
			// forward, otherwise a new one is created and shown. Either way it gets the current
			// To, Cc and Bcc, this form as its target and flagNum, which the buttons pass as 1 for
			// To, 2 for Cc and 3 for Bcc, and the Tools menu as 1.
			FormAddressBook addressBookForm = AppCommon.AddressBookForm;

			if (addressBookForm == null)
			{
				// Since there is no window, create a form object for the address book.
				addressBookForm = new FormAddressBook();
					
				// Set the values that correspond to the variables.
				addressBookForm.To  = this.textTo.Text;
				addressBookForm.Cc  = this.textCc.Text;
				addressBookForm.Bcc = this.textBcc.Text;

				// Assign the object of this window as member variable to the parent window and display the address book window.
				addressBookForm.EntryTargetForm = this;
				addressBookForm.FlagNumber = flagNum;
				addressBookForm.Show();
			}
			else
			{			
				// Set the values that correspond to the variables.
				addressBookForm.To  = this.textTo.Text;
				addressBookForm.Cc  = this.textCc.Text;
				addressBookForm.Bcc = this.textBcc.Text;

				// Assign the object of this window as member variable to the parent window and display the address book window.
				addressBookForm.EntryTargetForm = this;
				addressBookForm.FlagNumber = flagNum;
				AwFormUtility.ActivateWithStateNormal(addressBookForm);
			}
		}


		/// <summary>
		/// Get the text that organized two or more address text. 
		/// </summary>
		/// <param name="srcAddressesText">The text of the object.</param>
		/// <returns>The text that organized two or more address text</returns>
		private string getCorrectAddressesText(string srcAddressesText)
		{
			// Normalizes address separators; for example 'a@x;  b@y : c@z;' becomes 'a@x, b@y,
			// c@z'.
			string retAddressesText = srcAddressesText;


			// Collapse repeated spaces into one.
			while (0 <= retAddressesText.IndexOf("  "))
			{
				// Replacing until no double space remains reduces any run of spaces to one, since
				// a single Replace pass turns four spaces into two.
				retAddressesText = retAddressesText.Replace("  ", " ");
			}

			// Replace of letters.
			retAddressesText = retAddressesText.Replace(";", ",");
			// Semicolons and colons both become commas, so a colon anywhere in the text, not just
			// between addresses, is turned into a separator.
			retAddressesText = retAddressesText.Replace(":", ",");

			// These three steps give every comma exactly one following space and none before it: '
			// ,' and ', ' both collapse to ',', and then each ',' becomes ', '.
			retAddressesText = retAddressesText.Replace(" ,", ",");
			retAddressesText = retAddressesText.Replace(", ", ",");
			retAddressesText = retAddressesText.Replace(",", ", ");

			// Trimming spaces and then commas removes the trailing ', ' left by a final separator,
			// as in the example above.
			retAddressesText = retAddressesText.Trim(' ');
			retAddressesText = retAddressesText.Trim(',');


			return retAddressesText;
		}


		/// <summary>
		/// Shape the body of the text.
		/// </summary>
		/// <param name="adjustAll">A value whether it adjusts all letters or not.</param>
		/// <param name="deleteLineBreak">A value whether it deletes lf at the end of a line or not.</param>
		private void adjustBodyText(bool adjustAll, bool deleteLineBreak)
		{
			// The text for shaping text by taking it as a character. 
			string adjustText = "";

			// View point.
			Point viewPoint = AwControlUtility.GetPoint(this.richDisplayText);

			// Cursor position.
			int cursorPosition = this.richDisplayText.SelectionStart;

			// Body text.
			string firstBodyText, srcBodyText, endBodyText;
			// The text is split into the part before the selection, the part to adjust and the
			// part after; adjusting everything leaves the outer parts empty.
			if (adjustAll)
			{
				// [All letters]
				firstBodyText = "";
				srcBodyText = this.richDisplayText.Text;
				endBodyText = "";
			}
			else
			{
				// [Selection region]
				firstBodyText = this.richDisplayText.Text.Substring(
					0, this.richDisplayText.SelectionStart);
				srcBodyText = this.richDisplayText.SelectedText;
				endBodyText = this.richDisplayText.Text.Substring(
					this.richDisplayText.SelectionStart + this.richDisplayText.SelectionLength);
			}


			// Reflect the sentence of insertion.
			adjustText = firstBodyText;
			// A line feed is added between the unchanged part and the adjusted part when the
			// boundary has none, so the adjusted text starts and ends on its own line; for example
			// 'ab' with 'b' selected becomes 'a', LF, then the adjusted 'b'.
			if (0 < firstBodyText.Length && firstBodyText.EndsWith("\n") == false)
			{
				adjustText += "\n";
			}
			// The adjuster works with LF line breaks, matching the editor's text; it is given
			// AppCommon.AdjustLen as the length to fit, and deleteLineBreak is passed on to it.
			AwTextAdjust textAdjust = new AwTextAdjust();
			textAdjust.NewLineChar = NewLineCharType.LF;
			adjustText += textAdjust.GetAdjustedText(srcBodyText, AppCommon.AdjustLen, true, deleteLineBreak);
			if (0 < endBodyText.Length && endBodyText.StartsWith("\n") == false)
			{
				adjustText += "\n";
			}
			adjustText += endBodyText;
			

			// Create a Label for avoiding screen flicker. 
			Label avoidFlicker = new Label();
			// A label the size of the editor, placed inside it and on top, hides the
			// delete-and-rebuild below while it runs, and is removed at the end.
			avoidFlicker.Location = this.richDisplayText.Location;
			avoidFlicker.Size = this.richDisplayText.Size;
			avoidFlicker.ForeColor = this.richDisplayText.BackColor;
			this.richDisplayText.Controls.Add(avoidFlicker);
			avoidFlicker.BringToFront();
			this.richDisplayText.Focus();


			// Delete all the letters that were in the text.
			this.richDisplayText.SelectAll();
			// Focus is set just before, so this Delete keystroke reaches the editor. The old text
			// is removed by the keystroke and the new text added with AppendText, so the change
			// goes through the editor as edits; the Undo and Redo handlers step over the empty
			// text this leaves between the two states.
			SendKeys.SendWait("{DELETE}");

			// Insert the letter in turn.
			this.richDisplayText.AppendText(adjustText);


			// Reflect the display position.
			AwControlUtility.SetPoint(this.richDisplayText, viewPoint);

			// Revert to the original display position.
			this.richDisplayText.SelectionStart = cursorPosition;

			// Destroy the Label.
			this.richDisplayText.Controls.Remove(avoidFlicker);
		}

		#endregion


		/// <summary>
		/// Dispose
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Managed components are released only when this is called through Dispose, not from a
			// finalizer.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}



		#region Windows

		/// <summary>
		/// Initialize component
		/// 
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormMailEdit));
			this.imageListToolBar = new System.Windows.Forms.ImageList(this.components);
			this.textCc = new System.Windows.Forms.TextBox();
			this.textBcc = new System.Windows.Forms.TextBox();
			this.textSubject = new System.Windows.Forms.TextBox();
			this.labelSubject = new System.Windows.Forms.Label();
			this.richDisplayText = new System.Windows.Forms.RichTextBox();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.toolBarButton1 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton2 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton3 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton4 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton5 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton6 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton7 = new System.Windows.Forms.ToolBarButton();
			this.textTo = new System.Windows.Forms.TextBox();
			this.listViewPartMessage = new System.Windows.Forms.ListView();
			this.imageListPartMessage = new System.Windows.Forms.ImageList(this.components);
			this.panel1 = new System.Windows.Forms.Panel();
			this.buttonTo = new System.Windows.Forms.Button();
			this.buttonCc = new System.Windows.Forms.Button();
			this.buttonBcc = new System.Windows.Forms.Button();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuFile = new System.Windows.Forms.MenuItem();
			this.menuFileClose = new System.Windows.Forms.MenuItem();
			this.menuEdit = new System.Windows.Forms.MenuItem();
			this.menuEditUndo = new System.Windows.Forms.MenuItem();
			this.menuEditRedo = new System.Windows.Forms.MenuItem();
			this.menuEditLine1 = new System.Windows.Forms.MenuItem();
			this.menuEditAdjustAll = new System.Windows.Forms.MenuItem();
			this.menuEditAdjustAllLeave = new System.Windows.Forms.MenuItem();
			this.menuEditAdjustAllDelete = new System.Windows.Forms.MenuItem();
			this.menuEditAdjustSelected = new System.Windows.Forms.MenuItem();
			this.menuEditAdjustSelectedLfLeave = new System.Windows.Forms.MenuItem();
			this.menuEditAdjustSelectedLfDelete = new System.Windows.Forms.MenuItem();
			this.menuMail = new System.Windows.Forms.MenuItem();
			this.menuMailSaveSend = new System.Windows.Forms.MenuItem();
			this.menuMailSaveDraft = new System.Windows.Forms.MenuItem();
			this.menuMailLine1 = new System.Windows.Forms.MenuItem();
			this.menuMailAttachFiles = new System.Windows.Forms.MenuItem();
			this.menuMailOpenAttachment = new System.Windows.Forms.MenuItem();
			this.menuMailSaveAttachment = new System.Windows.Forms.MenuItem();
			this.menuMailDeleteAttachment = new System.Windows.Forms.MenuItem();
			this.menuMailLine2 = new System.Windows.Forms.MenuItem();
			this.menuMailSgn = new System.Windows.Forms.MenuItem();
			this.menuMailSelectedSgn = new System.Windows.Forms.MenuItem();
			this.menuTool = new System.Windows.Forms.MenuItem();
			this.menuToolAddressBook = new System.Windows.Forms.MenuItem();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// imageListToolBar
			// 
			this.imageListToolBar.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.imageListToolBar.ImageSize = new System.Drawing.Size(16, 16);
			this.imageListToolBar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListToolBar.ImageStream")));
			this.imageListToolBar.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// textCc
			// 
			this.textCc.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.textCc.Location = new System.Drawing.Point(59, 49);
			this.textCc.Name = "textCc";
			this.textCc.Size = new System.Drawing.Size(530, 19);
			this.textCc.TabIndex = 4;
			this.textCc.Text = "";
			this.textCc.Leave += new System.EventHandler(this.textCc_Leave);
			// 
			// textBcc
			// 
			this.textBcc.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.textBcc.Location = new System.Drawing.Point(59, 72);
			this.textBcc.Name = "textBcc";
			this.textBcc.Size = new System.Drawing.Size(530, 19);
			this.textBcc.TabIndex = 6;
			this.textBcc.Text = "";
			this.textBcc.Leave += new System.EventHandler(this.textBcc_Leave);
			// 
			// textSubject
			// 
			this.textSubject.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.textSubject.Location = new System.Drawing.Point(59, 95);
			this.textSubject.Name = "textSubject";
			this.textSubject.Size = new System.Drawing.Size(530, 19);
			this.textSubject.TabIndex = 8;
			this.textSubject.Text = "";
			// 
			// labelSubject
			// 
			this.labelSubject.Location = new System.Drawing.Point(2, 94);
			this.labelSubject.Name = "labelSubject";
			this.labelSubject.Size = new System.Drawing.Size(54, 19);
			this.labelSubject.TabIndex = 7;
			this.labelSubject.Text = "Subject";
			this.labelSubject.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// richDisplayText
			// 
			this.richDisplayText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.richDisplayText.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.richDisplayText.DetectUrls = false;
			this.richDisplayText.Name = "richDisplayText";
			this.richDisplayText.Size = new System.Drawing.Size(584, 242);
			this.richDisplayText.TabIndex = 0;
			this.richDisplayText.Text = "";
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
																						this.toolBarButton7});
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.imageListToolBar;
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(592, 25);
			this.toolBar1.TabIndex = 0;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// toolBarButton1
			// 
			this.toolBarButton1.ImageIndex = 0;
			this.toolBarButton1.ToolTipText = "Save to Send";
			// 
			// toolBarButton2
			// 
			this.toolBarButton2.ImageIndex = 1;
			this.toolBarButton2.ToolTipText = "Save to Draft";
			// 
			// toolBarButton3
			// 
			this.toolBarButton3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButton4
			// 
			this.toolBarButton4.ImageIndex = 2;
			this.toolBarButton4.ToolTipText = "Attach Files";
			// 
			// toolBarButton5
			// 
			this.toolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButton6
			// 
			this.toolBarButton6.ImageIndex = 3;
			this.toolBarButton6.ToolTipText = "Undo";
			// 
			// toolBarButton7
			// 
			this.toolBarButton7.ImageIndex = 4;
			this.toolBarButton7.ToolTipText = "Redo";
			// 
			// textTo
			// 
			this.textTo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.textTo.Location = new System.Drawing.Point(59, 26);
			this.textTo.Name = "textTo";
			this.textTo.Size = new System.Drawing.Size(530, 19);
			this.textTo.TabIndex = 2;
			this.textTo.Text = "";
			this.textTo.Leave += new System.EventHandler(this.textTo_Leave);
			// 
			// listViewPartMessage
			// 
			this.listViewPartMessage.AllowDrop = true;
			this.listViewPartMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.listViewPartMessage.BackColor = System.Drawing.SystemColors.Control;
			this.listViewPartMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.listViewPartMessage.Location = new System.Drawing.Point(0, 245);
			this.listViewPartMessage.Name = "listViewPartMessage";
			this.listViewPartMessage.Size = new System.Drawing.Size(584, 34);
			this.listViewPartMessage.SmallImageList = this.imageListPartMessage;
			this.listViewPartMessage.TabIndex = 1;
			this.listViewPartMessage.View = System.Windows.Forms.View.List;
			this.listViewPartMessage.DoubleClick += new System.EventHandler(this.listViewPartMessage_DoubleClick);
			this.listViewPartMessage.KeyUp += new System.Windows.Forms.KeyEventHandler(this.listViewPartMessage_KeyUp);
			this.listViewPartMessage.DragDrop += new System.Windows.Forms.DragEventHandler(this.listViewPartMessage_DragDrop);
			this.listViewPartMessage.Leave += new System.EventHandler(this.listViewPartMessage_Leave);
			this.listViewPartMessage.DragEnter += new System.Windows.Forms.DragEventHandler(this.listViewPartMessage_DragEnter);
			this.listViewPartMessage.SelectedIndexChanged += new System.EventHandler(this.listViewPartMessage_SelectedIndexChanged);
			// 
			// imageListPartMessage
			// 
			this.imageListPartMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.imageListPartMessage.ImageSize = new System.Drawing.Size(16, 16);
			this.imageListPartMessage.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// panel1
			// 
			this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					 this.richDisplayText,
																					 this.listViewPartMessage});
			this.panel1.Location = new System.Drawing.Point(1, 118);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(588, 283);
			this.panel1.TabIndex = 9;
			// 
			// buttonTo
			// 
			this.buttonTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonTo.Location = new System.Drawing.Point(2, 26);
			this.buttonTo.Name = "buttonTo";
			this.buttonTo.Size = new System.Drawing.Size(54, 19);
			this.buttonTo.TabIndex = 1;
			this.buttonTo.Text = "To";
			this.buttonTo.Click += new System.EventHandler(this.buttonTo_Click);
			// 
			// buttonCc
			// 
			this.buttonCc.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCc.Location = new System.Drawing.Point(2, 49);
			this.buttonCc.Name = "buttonCc";
			this.buttonCc.Size = new System.Drawing.Size(54, 19);
			this.buttonCc.TabIndex = 3;
			this.buttonCc.Text = "Cc";
			this.buttonCc.Click += new System.EventHandler(this.buttonCc_Click);
			// 
			// buttonBcc
			// 
			this.buttonBcc.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonBcc.Location = new System.Drawing.Point(2, 72);
			this.buttonBcc.Name = "buttonBcc";
			this.buttonBcc.Size = new System.Drawing.Size(54, 19);
			this.buttonBcc.TabIndex = 5;
			this.buttonBcc.Text = "Bcc";
			this.buttonBcc.Click += new System.EventHandler(this.buttonBcc_Click);
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuFile,
																					  this.menuEdit,
																					  this.menuMail,
																					  this.menuTool});
			// 
			// menuFile
			// 
			this.menuFile.Index = 0;
			this.menuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuFileClose});
			this.menuFile.Text = "&File";
			// 
			// menuFileClose
			// 
			this.menuFileClose.Index = 0;
			this.menuFileClose.Text = "&Close";
			this.menuFileClose.Click += new System.EventHandler(this.menuFileClose_Click);
			// 
			// menuEdit
			// 
			this.menuEdit.Index = 1;
			this.menuEdit.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuEditUndo,
																					 this.menuEditRedo,
																					 this.menuEditLine1,
																					 this.menuEditAdjustAll,
																					 this.menuEditAdjustSelected});
			this.menuEdit.Text = "&Edit";
			// 
			// menuEditUndo
			// 
			this.menuEditUndo.Index = 0;
			this.menuEditUndo.Text = "&Undo";
			this.menuEditUndo.Click += new System.EventHandler(this.menuEditUndo_Click);
			// 
			// menuEditRedo
			// 
			this.menuEditRedo.Index = 1;
			this.menuEditRedo.Text = "&Redo";
			this.menuEditRedo.Click += new System.EventHandler(this.menuEditRedo_Click);
			// 
			// menuEditLine1
			// 
			this.menuEditLine1.Index = 2;
			this.menuEditLine1.Text = "-";
			// 
			// menuEditAdjustAll
			// 
			this.menuEditAdjustAll.Index = 3;
			this.menuEditAdjustAll.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																							  this.menuEditAdjustAllLeave,
																							  this.menuEditAdjustAllDelete});
			this.menuEditAdjustAll.Text = "Adjust &All Text";
			// 
			// menuEditAdjustAllLeave
			// 
			this.menuEditAdjustAllLeave.Index = 0;
			this.menuEditAdjustAllLeave.Text = "Adjust - &Keep Line Breaks";
			this.menuEditAdjustAllLeave.Click += new System.EventHandler(this.menuEditAdjustAllLeave_Click);
			// 
			// menuEditAdjustAllDelete
			// 
			this.menuEditAdjustAllDelete.Index = 1;
			this.menuEditAdjustAllDelete.Text = "Adjust - &Delete Line Breaks";
			this.menuEditAdjustAllDelete.Click += new System.EventHandler(this.menuEditAdjustAllDelete_Click);
			// 
			// menuEditAdjustSelected
			// 
			this.menuEditAdjustSelected.Index = 4;
			this.menuEditAdjustSelected.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																									this.menuEditAdjustSelectedLfLeave,
																									this.menuEditAdjustSelectedLfDelete});
			this.menuEditAdjustSelected.Text = "Adjust &Selected Text";
			// 
			// menuEditAdjustSelectedLfLeave
			// 
			this.menuEditAdjustSelectedLfLeave.Index = 0;
			this.menuEditAdjustSelectedLfLeave.Text = "Adjust - &Keep Line Breaks";
			this.menuEditAdjustSelectedLfLeave.Click += new System.EventHandler(this.menuEditAdjustSelectedLfLeave_Click);
			// 
			// menuEditAdjustSelectedLfDelete
			// 
			this.menuEditAdjustSelectedLfDelete.Index = 1;
			this.menuEditAdjustSelectedLfDelete.Text = "Adjust - &Delete Line Breaks";
			this.menuEditAdjustSelectedLfDelete.Click += new System.EventHandler(this.menuEditAdjustSelectedLfDelete_Click);
			// 
			// menuMail
			// 
			this.menuMail.Index = 2;
			this.menuMail.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuMailSaveSend,
																					 this.menuMailSaveDraft,
																					 this.menuMailLine1,
																					 this.menuMailAttachFiles,
																					 this.menuMailOpenAttachment,
																					 this.menuMailSaveAttachment,
																					 this.menuMailDeleteAttachment,
																					 this.menuMailLine2,
																					 this.menuMailSgn,
																					 this.menuMailSelectedSgn});
			this.menuMail.Text = "&Mail";
			// 
			// menuMailSaveSend
			// 
			this.menuMailSaveSend.Index = 0;
			this.menuMailSaveSend.Text = "Save to &Send";
			this.menuMailSaveSend.Click += new System.EventHandler(this.menuMailSaveSend_Click);
			// 
			// menuMailSaveDraft
			// 
			this.menuMailSaveDraft.Index = 1;
			this.menuMailSaveDraft.Text = "Save to &Draft";
			this.menuMailSaveDraft.Click += new System.EventHandler(this.menuMailSaveDraft_Click);
			// 
			// menuMailLine1
			// 
			this.menuMailLine1.Index = 2;
			this.menuMailLine1.Text = "-";
			// 
			// menuMailAttachFiles
			// 
			this.menuMailAttachFiles.Index = 3;
			this.menuMailAttachFiles.Text = "&Attach Files";
			this.menuMailAttachFiles.Click += new System.EventHandler(this.menuMailAttachFiles_Click);
			// 
			// menuMailOpenAttachment
			// 
			this.menuMailOpenAttachment.Enabled = false;
			this.menuMailOpenAttachment.Index = 4;
			this.menuMailOpenAttachment.Text = "&Open Attachments";
			this.menuMailOpenAttachment.Click += new System.EventHandler(this.menuMailOpenAttachment_Click);
			// 
			// menuMailSaveAttachment
			// 
			this.menuMailSaveAttachment.Enabled = false;
			this.menuMailSaveAttachment.Index = 5;
			this.menuMailSaveAttachment.Text = "Sa&ve Attachments";
			this.menuMailSaveAttachment.Click += new System.EventHandler(this.menuMailSaveAttachment_Click);
			// 
			// menuMailDeleteAttachment
			// 
			this.menuMailDeleteAttachment.Enabled = false;
			this.menuMailDeleteAttachment.Index = 6;
			this.menuMailDeleteAttachment.Text = "D&elete Attachments";
			this.menuMailDeleteAttachment.Click += new System.EventHandler(this.menuMailDeleteAttachment_Click);
			// 
			// menuMailLine2
			// 
			this.menuMailLine2.Index = 7;
			this.menuMailLine2.Text = "-";
			// 
			// menuMailSgn
			// 
			this.menuMailSgn.Enabled = false;
			this.menuMailSgn.Index = 8;
			this.menuMailSgn.Text = "Add S&ignature";
			this.menuMailSgn.Click += new System.EventHandler(this.menuMailSgn_Click);
			// 
			// menuMailSelectedSgn
			// 
			this.menuMailSelectedSgn.Enabled = false;
			this.menuMailSelectedSgn.Index = 9;
			this.menuMailSelectedSgn.Text = "Add Se&lected Signature";
			// 
			// menuTool
			// 
			this.menuTool.Index = 3;
			this.menuTool.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.menuToolAddressBook});
			this.menuTool.Text = "&Tools";
			// 
			// menuToolAddressBook
			// 
			this.menuToolAddressBook.Index = 0;
			this.menuToolAddressBook.Text = "&Address Book";
			this.menuToolAddressBook.Click += new System.EventHandler(this.menuToolAddressBook_Click);
			// 
			// FormMailEdit
			// 
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
			this.ClientSize = new System.Drawing.Size(592, 403);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel1,
																		  this.textTo,
																		  this.buttonTo,
																		  this.textCc,
																		  this.textBcc,
																		  this.textSubject,
																		  this.labelSubject,
																		  this.buttonCc,
																		  this.buttonBcc,
																		  this.toolBar1});
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mainMenu1;
			this.Name = "FormMailEdit";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Mail Edit";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.FormMailEdit_Closing);
			this.Load += new System.EventHandler(this.FormMailEdit_Load);
			this.Activated += new System.EventHandler(this.FormMailEdit_Activated);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion

		#region Events

		private void FormMailEdit_Load(object sender, System.EventArgs e)
		{
			// Readjustment of a place and a size.
			Telsano.Utility.AwFormSetting formSetting = new AwFormSetting();
			// The location and size saved by the closing handler are restored before the content
			// is loaded.
			formSetting.RestoreLocation(this);
			formSetting.RestoreSize(this);


			// Setup message.
			if (AppCommon.GetSrcMessageExists(_messageDataId, true))
			{
				// A source message is loaded only when its file exists, so a fresh form opens
				// empty; the snapshot below is taken after loading, which makes the loaded content
				// count as unchanged.
				this.setupMessage();
			}

			// State of saving.
			this._oldTo = this.textTo.Text;
			this._oldCc = this.textCc.Text;
			this._oldBcc = this.textBcc.Text;
			this._oldSubject = this.textSubject.Text;
			this._oldDisplayText = this.richDisplayText.Text;

			// Body
			this.richDisplayText.ContextMenu = this._cmenuDisplayText;
			// The context menus are attached once here; setupMenu only refills their items.
			this.listViewPartMessage.ContextMenu =this._cmenuAttachmentListView;

			// Menu
			this.setupMenu();
			// Edition limits come after setupMenu, so it cannot re-enable what they switch off.
			this.setupControlStateForCurrentEdition();
		}

		private void FormMailEdit_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Save the state.
			Telsano.Utility.AwFormSetting formSetting = new AwFormSetting();
			formSetting.SaveLocation(this);
			formSetting.SaveSize(this);

			// Remove the mark for "Send message problem".
			if (_messageNodeId == AppSystemNodeId.Send)
			{
				// When the message belongs to the Send node, its md1_permitsend flag is set back
				// to true whenever this handler runs, saved or not, and the table change is
				// written through DbExDataMd1.
				DataRow row = AppCommon.DvMd1.Table.Rows.Find(this._messageDataId);
				if (row != null)
				{
					row["md1_permitsend"] = true;
					AppCommon.DbExDataMd1.Update();
				}
				row = null;
			}

			// Terminate when this form is not saving.
			if (_saveButtonPushed == false)
			{
				// Exit if the message was unchanged.
				if (getStateMessageChanged() == false)
				{
					// Closing without a save command and without changes writes nothing.
					return;
				}

				// Confirm whether may I save it to draft.
				if (this._messageNodeId == Guid.Empty)
				{
					// A message with no node yet is assigned to Draft before the question is
					// asked, so answering Yes saves it there.
					this._messageNodeId = AppSystemNodeId.Draft;


					string message = "Do you save this message to the draft?    ";

					DialogResult result = MessageBox.Show(
						message,
						"Confirmation",
						MessageBoxButtons.YesNoCancel,
						MessageBoxIcon.Information
						);

					// Yes falls through to the save below, No closes without saving, and Cancel
					// keeps the form open by setting e.Cancel.
					switch (result)
					{
						case DialogResult.Yes :
							// go to next.
							break;
						case DialogResult.No :
							// Quit without saving.
							return;
						case DialogResult.Cancel :
							// Cancel the close of the window.
							e.Cancel = true;
							return;
					}
				}
				else
				{
					// A message that already has a node is saved back to that node on Yes.
					string message = "Do you save this message?    ";

					DialogResult result = MessageBox.Show(
						message,
						"Confirmation",
						MessageBoxButtons.YesNoCancel,
						MessageBoxIcon.Information
						);

					switch (result)
					{
						case DialogResult.Yes :
							// go to next.
							break;
						case DialogResult.No :
							// Quit without saving.
							return;
						case DialogResult.Cancel :
							// Cancel the close of the window.
							e.Cancel = true;
							return;
					}
				}
			}
			// End Of Terminate when this form is not saving.



			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;


			// Create eml file.
			this.createMessage(true);


			// Setup the cache of the message.
			Encoding srcCharsetEnc = AppCommon.GetSrcMessageEncoding(_messageDataId, true);
			// As in setupMessage, the charset of the file just written is preferred and the
			// application charset is the fallback.
			if (srcCharsetEnc == null)
			{
				srcCharsetEnc = AppCommon.CharsetEnc;
			}

			// The order matters: the message file is written first, then its cache is rebuilt from
			// that file, then the in-memory table is filled from it under the chosen node. Unlike
			// in setupMessage, the cache is rebuilt here unconditionally so it reflects the edit.
			AppCommon.CreateCacheMessage(
				_messageDataId,
				true,
				srcCharsetEnc);

			// Setup memory database data.
			AppCommon.SetupMdbDataFromSrcMessage(
				_messageDataId, 
				true, 
				AppCommon.CharsetEnc, 
				_messageNodeId
				);


			// Tells the rest of the application that its views need refreshing.
			AppCommon.NeedControlsUpdate = true;


			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		private void FormMailEdit_Activated(object sender, System.EventArgs e)
		{
			// Menu
			this.setupMenu();
			// Activation rebuilds the menus, so the signature rows and the edition state are
			// current each time the form comes to the front.
			this.setupControlStateForCurrentEdition();
		}
		#endregion


		#region Menu

		#region menuFile

		private void menuFileClose_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		#endregion

		#region menuEdit

		private void menuEditUndo_Click(object sender, System.EventArgs e)
		{
			// The editor is disabled while undoing, and the cursor and scroll position are
			// restored afterwards, so the caret stays where it was.
			this.richDisplayText.Enabled = false;


			// Save the view point.
			Point viewPoint = AwControlUtility.GetPoint(this.richDisplayText);

			// Save the cursor position.
			int cursorPosition = this.richDisplayText.SelectionStart;


			// If an undo step lands on empty text, such as the state left between the delete and
			// the append in adjustBodyText, one more step is taken to reach real content.
			this.richDisplayText.Undo();
			// If it is empty, retrograde more next.
			if (this.richDisplayText.Text == "")
			{
				this.richDisplayText.Undo();
			}


			// Reproduce the cursor position.
			this.richDisplayText.SelectionStart = cursorPosition;
			this.richDisplayText.SelectionLength = 0;

			// Reproduce the display position.
			AwControlUtility.SetPoint(this.richDisplayText, viewPoint);


			this.richDisplayText.Enabled = true;
		}

		private void menuEditRedo_Click(object sender, System.EventArgs e)
		{
			// Redo mirrors Undo: the editor is disabled during the step, a second step passes over
			// an empty intermediate text, and the cursor and view are restored.
			this.richDisplayText.Enabled = false;


			// Save the display position.
			Point viewPoint = AwControlUtility.GetPoint(this.richDisplayText);

			// Save the cursor position.
			int cursorPosition = this.richDisplayText.SelectionStart;


			// Redo, and redo once more if the text became empty.
			richDisplayText.Redo();
			if (this.richDisplayText.Text == "")
			{
				this.richDisplayText.Redo();
			}


			// Reproduce the cursor position.
			this.richDisplayText.SelectionStart = cursorPosition;
			this.richDisplayText.SelectionLength = 0;
			// Reproduce the display position.
			AwControlUtility.SetPoint(this.richDisplayText, viewPoint);


			this.richDisplayText.Enabled = true;
		}

		/// <summary>
		/// The four adjust commands differ only in their scope, the whole text or the selection,
		/// and in whether line breaks are deleted.
		/// </summary>
		private void menuEditAdjustAllLeave_Click(object sender, System.EventArgs e)
		{
			// Keep Line Breaks
			this.adjustBodyText(true, false);
		}

		private void menuEditAdjustAllDelete_Click(object sender, System.EventArgs e)
		{
			// Delete Line Breaks
			this.adjustBodyText(true, true);
		}

		private void menuEditAdjustSelectedLfLeave_Click(object sender, System.EventArgs e)
		{
			// Keep Line Breaks
			this.adjustBodyText(false, false);
		}

		private void menuEditAdjustSelectedLfDelete_Click(object sender, System.EventArgs e)
		{
			// Delete Line Breaks
			this.adjustBodyText(false, true);
		}
		#endregion
		
		#region menuMail

		/// <summary>
		/// Sending needs a To value that is not just spaces and a non-empty subject; if either
		/// check fails, a notice is shown and focus goes to that field. A subject of only spaces
		/// passes, since it is not trimmed.
		/// </summary>
		private void menuMailSaveSend_Click(object sender, System.EventArgs e)
		{
			// Confirm whether the setting of "To" is present or not.
			if (this.textTo.Text.Trim() == "")
			{
				string message = "Please set a destination.    ";

				MessageBox.Show(
					message,
					"Confirmation",
					MessageBoxButtons.OK,
					MessageBoxIcon.Information
					);
				this.textTo.Focus();
				return;
			}

			// Confirm whether the subject is present or not.
			if (this.textSubject.Text == "")
			{
				string message = "Please set a subject.    ";

				MessageBox.Show(
					message,
					"Confirmation",
					MessageBoxButtons.OK,
					MessageBoxIcon.Information
					);
				this.textSubject.Focus();
				return;
			}

			// Assign the destination as "Send message" and terminate the window.
			this._messageNodeId = AppSystemNodeId.Send;
			// Setting the flag before Close lets the closing handler save straight to the Send
			// node without asking.
			this._saveButtonPushed = true;
			this.Close();
			// Focus then returns to the main window.
			AppCommon.MainForm.Activate();
		}

		/// <summary>
		/// This works like Send, but saves to Draft and skips the recipient and subject checks.
		/// </summary>
		private void menuMailSaveDraft_Click(object sender, System.EventArgs e)
		{
			// Assign the destination as "Draft" and terminate the window.
			this._messageNodeId = AppSystemNodeId.Draft;
			this._saveButtonPushed = true;
			this.Close();
			AppCommon.MainForm.Activate();
		}

		/// <summary>
		/// When the dialog returns null, nothing is added; otherwise each file is encoded with the
		/// application's attachment encoding and added in order.
		/// </summary>
		private void menuMailAttachFiles_Click(object sender, System.EventArgs e)
		{

			// Select the files to attach.
			string[] files = AwFileDialog.GetOpenFileNames("Attach Files", "", "");


			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;


			// Insert a file.
			if (files != null)
			{
				for (int i = 0; i < files.Length; i++)
				{
					addAttachment(files[i], AppCommon.AttachmentEncodingType);
					this._attachmentChanged = true;
				}
			}

			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// Opening first writes the current message with eml set to false, then hands each selected
		/// item's tag to AppCommon.OpenAttachment under the same id and flag.
		/// </summary>
		private void menuMailOpenAttachment_Click(object sender, System.EventArgs e)
		{
			// Confirm whether a file is selected or not.
			if (this.listViewPartMessage.SelectedItems.Count == 0)
			{
				string message = "Please select a file.    ";

				MessageBox.Show(
					message,
					"Confirmation",
					MessageBoxButtons.OK,
					MessageBoxIcon.Information
					);
				return;
			}


			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			// Create eml file.
			this.createMessage(false);

			// Open the attachment.
			for (int i = 0; i < this.listViewPartMessage.SelectedItems.Count; i++)
			{
				AppCommon.OpenAttachment(this._messageDataId, false, (AppPartMessageListViewItemTag)this.listViewPartMessage.SelectedItems[i].Tag);
			}

			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// Saving follows the same steps as opening and ends in AppCommon.SaveAttachment.
		/// </summary>
		private void menuMailSaveAttachment_Click(object sender, System.EventArgs e)
		{
			// Confirm whether a file is selected or not.
			if (this.listViewPartMessage.SelectedItems.Count == 0)
			{
				string message = "Please select a file.    ";

				MessageBox.Show(
					message,
					"Confirmation",
					MessageBoxButtons.OK,
					MessageBoxIcon.Information
					);
				return;
			}


			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			// Create eml file.
			this.createMessage(false);

			// Save the attachment.
			for (int i = 0; i < this.listViewPartMessage.SelectedItems.Count; i++)
			{
				AppCommon.SaveAttachment(this._messageDataId, false, (AppPartMessageListViewItemTag)this.listViewPartMessage.SelectedItems[i].Tag);
			}

			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		private void menuMailDeleteAttachment_Click(object sender, System.EventArgs e)
		{
			// Delete the selected item. 
			int index = 0;
			// The index advances only past unselected items, because removing an item shifts the
			// next one into the same index; with items A and B selected and C not, both removals
			// happen at index 0 and the loop ends at index 1.
			while (index < this.listViewPartMessage.Items.Count)
			{
				if (this.listViewPartMessage.Items[index].Selected)
				{
					this.listViewPartMessage.Items[index].Remove();
					this._attachmentChanged = true;
				}
				else
				{
					index ++;
				}
			}
		}

		private void menuMailSgn_Click(object sender, System.EventArgs e)
		{
			// Appends the standard signature at the end of the body, whatever the cursor position;
			// the submenu handler below does the same for the chosen row.
			this.richDisplayText.AppendText(this._sgnBodyStandard);
		}

		private void menuMailSgnSub_Click(object sender, System.EventArgs e)
		{
			MenuItem senderMenuItem = (MenuItem)sender;

			// Index is the item's position in the signature submenu, which setupMenu keeps equal
			// to its position in _sgnsBody.
			this.richDisplayText.AppendText(this._sgnsBody[senderMenuItem.Index]);
		}

		#endregion

		#region menuTool

		/// <summary>
		/// The Tools menu opens the address book for the To field.
		/// </summary>
		private void menuToolAddressBook_Click(object sender, System.EventArgs e)
		{
			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			// Display the address book.
			this.showAddressBook(1);

			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
		#endregion
		#endregion

		#region ToolBar

		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// Normalize the separators between the mail addresses.
			this.textTo.Text  = this.getCorrectAddressesText(this.textTo.Text);
			this.textCc.Text  = this.getCorrectAddressesText(this.textCc.Text);
			this.textBcc.Text = this.getCorrectAddressesText(this.textBcc.Text);


			// Addresses are normalized before every button action. The cases follow the button
			// positions in the toolbar: 0 Send, 1 Draft, 3 Attach, 5 Undo, 6 Redo; 2 and 4 are
			// separators and do nothing.
			switch (this.toolBar1.Buttons.IndexOf(e.Button))
			{
				case 0 :
					menuMailSaveSend_Click(null, null);
					break;
				case 1 :
					menuMailSaveDraft_Click(null, null);
					break;
				case 3 :
					menuMailAttachFiles_Click(null, null);
					break;
				case 5 :
					menuEditUndo_Click(null, null);
					break;
				case 6 :
					menuEditRedo_Click(null, null);
					break;
			}
		}
		#endregion

		#region ExclusiveController

		/// <summary>
		/// The wait cursor covers the time taken to create or activate the address book window.
		/// </summary>
		private void buttonTo_Click(object sender, System.EventArgs e)
		{
			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			// Display the address book.
			this.showAddressBook(1);

			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		private void buttonCc_Click(object sender, System.EventArgs e)
		{
			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			//  Display the address book.
			this.showAddressBook(2);

			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		private void buttonBcc_Click(object sender, System.EventArgs e)
		{
			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			// Display the address book.
			this.showAddressBook(3);

			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// Each address box is normalized when it loses focus, so typed separators are settled
		/// before saving.
		/// </summary>
		private void textTo_Leave(object sender, System.EventArgs e)
		{
			// Normalize the separators between the mail addresses.
			this.textTo.Text  = this.getCorrectAddressesText(this.textTo.Text);
		}

		private void textCc_Leave(object sender, System.EventArgs e)
		{
			// Normalize the separators between the mail addresses.
			this.textCc.Text  = this.getCorrectAddressesText(this.textCc.Text);
		}

		private void textBcc_Leave(object sender, System.EventArgs e)
		{
			// Normalize the separators between the mail addresses.
			this.textBcc.Text = this.getCorrectAddressesText(this.textBcc.Text);
		}

		/// <summary>
		/// The Delete key removes all selected attachments, the same as the menu command.
		/// </summary>
		private void listViewPartMessage_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == System.Windows.Forms.Keys.Delete)
			{
				this.menuMailDeleteAttachment_Click(null, null);
			}
		}

		
		/// <summary>
		/// Selection changes refresh the menus, so the attachment commands follow the selection.
		/// </summary>
		private void listViewPartMessage_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Menu
			this.setupMenu();
			this.setupControlStateForCurrentEdition();
		}
		#endregion


		#region ListViewEvents

		/// <summary>
		/// Double-clicking opens the selected attachments; with nothing selected, the open command
		/// shows its notice.
		/// </summary>
		private void listViewPartMessage_DoubleClick(object sender, System.EventArgs e)
		{
			this.menuMailOpenAttachment_Click(null, null);
		}
		
		/// <summary>
		/// Leaving the list refreshes the menus, which disables the attachment commands, since they
		/// need the list to have focus.
		/// </summary>
		private void listViewPartMessage_Leave(object sender, System.EventArgs e)
		{
			// Menu
			this.setupMenu();
			this.setupControlStateForCurrentEdition();
		}

		#endregion

		#region Drag And Drop of attachments.
		/// <summary>
		/// Change the mouse pointer as the cursor has entered inside the list view.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void listViewPartMessage_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Only file drops are accepted, shown as a copy; anything else is refused.
			if (e.Data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop, false) == true)
			{
				e.Effect = DragDropEffects.Copy;  
				return;
			}
			e.Effect = DragDropEffects.None;
		}

		
		/// <summary>
		/// Add an attachment that dragged and dropped.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void listViewPartMessage_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Checks whether data is dragged and dropped or not.
			object dataObject = e.Data.GetData(System.Windows.Forms.DataFormats.FileDrop, false);
			// Drops without a file list, or with an empty one, are ignored.
			if (dataObject == null)
			{
				return;
			}

			// Checks whether data are one or more file names or not.
			string[] dragFiles;
			if (dataObject is string[])
			{
				dragFiles = (string[])dataObject;
				if (dragFiles.Length <= 0)
				{
					return;
				}
			}
			else
			{
				return;
			}


			// Change cursor.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			// Add an attachment.
			foreach (string eachFile in dragFiles)
			{
				// Paths that are not existing files, such as folders, are skipped, and only added
				// files mark the attachments as changed.
				if (System.IO.File.Exists(eachFile))
				{
					this.addAttachment(eachFile, AppCommon.AttachmentEncodingType);
					this._attachmentChanged = true;
				}
			}

			// Return cursor to original.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
		#endregion
	}
}
