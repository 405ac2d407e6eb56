/*
 * Edits one outgoing mail: the form fills its fields from a stored source message or starts blank,
 * collects attachments in a list view, and writes the result back as a message file when it
 * closes. FormMailEdit_Load calls setupMessage when a source exists, then records the field values
 * so getStateMessageChanged can tell later whether anything was edited. The Send and Draft
 * commands set _messageNodeId and _saveButtonPushed and then call Close, and
 * FormMailEdit_FormClosing does the saving through createMessage. Menus, the context menus and the
 * toolbar all share the same click handlers. setupMenu and setupControlStateForCurrentEdition run
 * again on activation and on list changes, because what is enabled depends on focus, selection and
 * edition.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.IO;
using Telsano.Utility;
using Telsano.IO;
using Telsano.Mail;

namespace MailMgr
{
    public partial class FormMailEdit : Form
    {
        /// <summary>
        /// Line break used in headers, in quoted reply text and between the parts of the generated
        /// message.
        /// </summary>
        private const string CRLF = "\r\n";

        /// <summary>
        /// Chooses how setupMessage turns the source into the new message: copied as is, as a
        /// reply, or as a forward.
        /// </summary>
        private AppMessageType _messageType;
        /// <summary>
        /// Set when attachments are added or deleted; getStateMessageChanged counts it as an edit
        /// because the list view has no snapshot to compare against.
        /// </summary>
        private bool           _attachmentChanged;
        /// <summary>
        /// True once Send or Draft was chosen, which makes FormMailEdit_FormClosing save without
        /// asking the user.
        /// </summary>
        private bool           _saveButtonPushed;

        /// <summary>
        /// For a reply or forward, setupMessage keeps the source id here before it gives
        /// _messageDataId a new Guid.
        /// </summary>
        private Guid   _originalMessageDataId     = Guid.Empty;
        /// <summary>
        /// Id of the message file that createMessage writes and that the attachment and cache calls
        /// read.
        /// </summary>
        private Guid   _messageDataId             = Guid.Empty;
        /// <summary>
        /// Target node of the saved message. Empty means none was chosen, and
        /// FormMailEdit_FormClosing then uses Draft.
        /// </summary>
        private Guid   _messageNodeId             = Guid.Empty;
        /// <summary>
        /// Threading header values for replies. setupMessage fills them and createMessage copies
        /// them into the new header.
        /// </summary>
        private string _in_Reply_To = "";
        private string _references = "";

        /// <summary>
        /// Values recorded at the end of FormMailEdit_Load, after setupMessage, so loaded content
        /// is not counted as an edit.
        /// </summary>
        private string _oldTo = "";
        private string _oldCc = "";
        private string _oldBcc = "";
        private string _oldSubject = "";
        private string _oldDisplayText = "";
        

        /// <summary>
        /// Context menus attached in FormMailEdit_Load. setupMenu clears and rebuilds their items
        /// on each call.
        /// </summary>
        private ContextMenuStrip _cmenuDisplayText      = new ContextMenuStrip();
        private ContextMenuStrip _cmenuAttachmentListView = new ContextMenuStrip();

        /// <summary>
        /// Rebuilds the attachment commands and both context menus from the current focus and
        /// selection. It runs on load, on activation and on list selection or leave, so the menus
        /// always match the latest state.
        /// </summary>
        private void setupMenu()
        {
            bool enabled = false;
            // The attachment commands are enabled only while the list itself has focus and at
            // least one item is selected. An unfocused list disables them even when items are
            // selected.
            if (this.listViewPartMessage.Focused && 0 < this.listViewPartMessage.SelectedItems.Count)
            {
                enabled = true;
            }
            else
            {
                enabled = false;
            }
            this.menuMailOpenAttachment.Enabled = enabled;
            this.menuMailSaveAttachment.Enabled = enabled;
            this.menuMailDeleteAttachment.Enabled = enabled;
            
            // The attachment context menu is empty when the commands are disabled, so a right
            // click on the list then shows no entries.
            this._cmenuAttachmentListView.Items.Clear();
            if (enabled)
            {
                this._cmenuAttachmentListView.Items.Add(this.menuMailOpenAttachment.Text, null, new EventHandler(menuMailOpenAttachment_Click));
                this._cmenuAttachmentListView.Items.Add(this.menuMailSaveAttachment.Text, null, new EventHandler(menuMailSaveAttachment_Click));
                this._cmenuAttachmentListView.Items.Add(this.menuMailDeleteAttachment.Text, null, new EventHandler(menuMailDeleteAttachment_Click));
            }



            // The selected signature submenu is cleared here and nothing adds items back, so it
            // stays empty.
            this.menuMailSelectedSgn.DropDownItems.Clear();

            this._cmenuDisplayText.Items.Clear();
            //---- editUndo ----
            this._cmenuDisplayText.Items.Add(this.menuEditUndo.Text, null, new EventHandler(menuEditUndo_Click));
            //---- editRedo ----
            this._cmenuDisplayText.Items.Add(this.menuEditRedo.Text, null, new EventHandler(menuEditRedo_Click));
            //---- Line ----
            this._cmenuDisplayText.Items.Add("-");
            //---- menuEditAdjustAll ----
            this._cmenuDisplayText.Items.Add(this.menuEditAdjustAll.Text);
            //---- menuEditAdjustSelected ----
            this._cmenuDisplayText.Items.Add(this.menuEditAdjustSelected.Text);


            // Items added so far are 0 Undo, 1 Redo, 2 separator, 3 Adjust All and 4 Adjust
            // Selected. The casts depend on this order, so inserting an item earlier would break
            // them.
            ToolStripMenuItem item1 = (ToolStripMenuItem)this._cmenuDisplayText.Items[3];

            item1.DropDownItems.Add(this.menuEditAdjustAllLeave.Text, null, new EventHandler(menuEditAdjustAllLeave_Click));
            item1.DropDownItems.Add(this.menuEditAdjustAllDelete.Text, null, new EventHandler(menuEditAdjustAllDelete_Click));

            ToolStripMenuItem item2 = (ToolStripMenuItem)this._cmenuDisplayText.Items[4];

            item2.DropDownItems.Add(this.menuEditAdjustSelectedLfLeave.Text, null, new EventHandler(menuEditAdjustSelectedLfLeave_Click));
            item2.DropDownItems.Add(this.menuEditAdjustSelectedLfDelete.Text, null, new EventHandler(menuEditAdjustSelectedLfDelete_Click));

        }

        /// <summary>
        /// Disables features by edition name, compared as exact strings. Light Edition also differs
        /// from Professional Edition, so it loses both groups. Nothing here enables a control
        /// again.
        /// </summary>
        private void setupControlStateForCurrentEdition()
        {
            if (AppValue.EditionName != "Professional Edition")
            {
                this.menuEditAdjustAll.Enabled = false;
                this.menuEditAdjustSelected.Enabled = false;

                this.menuMailSgn.Enabled = false;
                this.menuMailSelectedSgn.Enabled = false;
            }

            if (AppValue.EditionName == "Light Edition")
            {
                this.menuToolAddressBook.Enabled = false;
                this.buttonTo.Enabled = false;
                this.buttonCc.Enabled = false;
                this.buttonBcc.Enabled = false;

            }
        }

        /// <summary>
        /// Loads the source message named by _messageDataId into the fields in the form that
        /// _messageType requires. It reads from the cached copy and creates that cache first when
        /// it is missing.
        /// </summary>
        private void setupMessage()
        {
            // Uses the encoding recorded for the source and falls back to the application charset
            // when none is found.
            System.Text.Encoding messageEncoding = AppCommon.GetSrcMessageEncoding(this._messageDataId, true);
            if (messageEncoding == null)
                messageEncoding = AppCommon.CharsetEnc;

            if (AppCommon.GetSrcMessageCacheExists(this._messageDataId, true) == false)
            {
                //---- Creates a cache of message from _messageDataId ----
                AppCommon.CreateCacheMessage(this._messageDataId, true, messageEncoding);
            }

            string filePath = AppCommon.GetSrcMessageCachePath(this._messageDataId, true);
            // The cached text is read with the same encoding that the message is parsed with.
            AwMessageRead srcMessage = new AwMessageRead(AwFileProcessing.ReadText(filePath, messageEncoding), messageEncoding);

            switch (_messageType)
            {
                case AppMessageType.Normal:
                    this.textTo.Text      = srcMessage.Header.To;
                    this.textCc.Text      = srcMessage.Header.Cc;
                    this.textBcc.Text     = srcMessage.Header.Bcc;
                    this.textSubject.Text = srcMessage.Header.Subject;
                    this.richDisplayText.Text = srcMessage.Body.DisplayText;

                    this._in_Reply_To = "";
                    this._references  = "";
                    break;

                case AppMessageType.Re:
                    // A reply goes to Reply-To when the source has one, and to From otherwise. Cc
                    // and Bcc start empty.
                    if (srcMessage.Header.Reply_To != "")
                    {
                        this.textTo.Text = srcMessage.Header.Reply_To;
                    }
                    else
                    {
                        this.textTo.Text = srcMessage.Header.From;
                    }

                    this.textCc.Text = "";
                    this.textBcc.Text = "";

                    // The prefix test ignores case, so a subject that already starts with "RE:" or
                    // "re:" is kept unchanged and no second prefix is added.
                    if (srcMessage.Header.Subject.ToLower().StartsWith("re:") == false)
                        this.textSubject.Text = "Re: " + srcMessage.Header.Subject;
                    else
                        this.textSubject.Text = srcMessage.Header.Subject;

                    string str = "";

                    str += CRLF;
                    str += "------------------ Original Message Start ------------------\r\n";
                    str += "Date:    " + srcMessage.Header.Date        + CRLF;
                    str += "From:    " + srcMessage.Header.From        + CRLF;
                    str += "To:      " + srcMessage.Header.To          + CRLF;
                    if (srcMessage.Header.Cc != "")
                    {
                        str += "Cc:      " + srcMessage.Header.Cc      + CRLF;
                    }
                    str += "Subject: " + srcMessage.Header.Subject     + CRLF;
                    str += "---------\r\n";

                    // Each CRLF is first turned into a single CR, so CRLF and a lone CR both end a
                    // line. For example "a\r\nb" becomes the lines "a" and "b", which give
                    // ">a\r\n>b\r\n".
                    string originalText = srcMessage.Body.DisplayText.Replace(CRLF, "\r");
                    string[] originalLines = originalText.Split('\r');

                    for (int i = 0; i < originalLines.Length; i++)
                    {
                        str += ">" + originalLines[i] + CRLF;
                    }

                    str += "------------------- Original Message End -------------------";
                    this.richDisplayText.Text = str;

                    // The new message replies to the source's Message-Id.
                    this._in_Reply_To = srcMessage.Header.Message_Id;

                    // Only the last id of the existing References is kept, followed by the source
                    // id. For example, References "<a> <b>" and Message-Id "<c>" give "<b> <c>".
                    // Without References the chain is just the source id.
                    if (srcMessage.Header.References != "")
                    {
                        string[] refLines = srcMessage.Header.References.Trim().Split(' ');
                        this._references = refLines[refLines.Length - 1] + " " + srcMessage.Header.Message_Id;
                    }
                    else
                    {
                        this._references = srcMessage.Header.Message_Id;
                    }
                    break;

                // A forward starts with no recipients and, unlike a reply, carries the original
                // body without ">" quoting.
                case AppMessageType.Fw:
                    this.textTo.Text      = "";
                    this.textCc.Text      = "";
                    this.textBcc.Text     = "";

                    if (srcMessage.Header.Subject.ToLower().StartsWith("fw:") == false)
                        this.textSubject.Text = "Fw: " + srcMessage.Header.Subject;
                    else
                        this.textSubject.Text = srcMessage.Header.Subject;

                    str = "";

                    str += CRLF;
                    str += "------------------ Original Message Start ------------------\r\n";
                    str += "Date:    " + srcMessage.Header.Date + CRLF;
                    str += "From:    " + srcMessage.Header.From + CRLF;
                    str += "To:      " + srcMessage.Header.To + CRLF;
                    if (srcMessage.Header.Cc != "")
                    {
                        str += "Cc:      " + srcMessage.Header.Cc + CRLF;
                    }
                    str += "Subject: " + srcMessage.Header.Subject + CRLF;
                    str += "---------\r\n";
                    str += srcMessage.Body.DisplayText + CRLF;
                    str +="------------------- Original Message End -------------------";
                    this.richDisplayText.Text = str;

                    this._in_Reply_To = "";
                    this._references = "";

                    break;
            }

            // Replies and forwards become new messages: the source id is kept and a new id is used
            // for the file that createMessage writes, so the source file is not overwritten.
            if (this._messageType != AppMessageType.Normal)
            {
                this._originalMessageDataId = this._messageDataId;
                this._messageDataId = Guid.NewGuid();
            }

            // Replies stop here and carry no attachments. Normal and forward messages continue on
            // to list the source attachments.
            if (this._messageType == AppMessageType.Re)
                return;

            if (srcMessage.Body.PartMessages != null)
            {
                for (int i = 0; i < srcMessage.Body.PartMessages.Length; i++)
                {
                    // Only parts with a file name become list entries. Other parts are not shown.
                    if (srcMessage.Body.PartMessages[i].Header.Filename != "")
                    {
                        ListViewItem item = new ListViewItem();
                        AppPartMessageListViewItemTag tag = new AppPartMessageListViewItemTag();

                        string fileName = srcMessage.Body.PartMessages[i].Header.Filename;
                        string fileExtName = Path.GetExtension(fileName);
                        // The path is built from the workspace path, "\\dummy" and the
                        // attachment's extension, so "report.pdf" gives "<workspace>\dummy.pdf".
                        // The icon for that path is what goes into the image list.
                        string tempPath = AppCommon.AppWorkSpacePath + "\\dummy" + fileExtName;

                        byte[] dummyBytes = null;
                        AwFileProcessing.WriteBytes(tempPath, dummyBytes);

                        this.imageListPartMessage.Images.Add(AwIcon.GetIcon(tempPath));

                        tag.Type = "";
                        tag.FileName = fileName;
                        tag.Encoding = srcMessage.Body.PartMessages[i].Header.Content_Transfer_Encoding;
                        // The part's cache id is read from the custom header field
                        // "X-MailMgr-PartCacheId". createMessage later uses it to find the encoded
                        // content.
                        tag.CacheId = srcMessage.Body.PartMessages[i].Header.GetFieldValue("X-MailMgr-PartCacheId");

                        item.Text = Path.GetFileNameWithoutExtension(tag.FileName);
                        item.Tag = tag;
                        // The item takes the index of the image just added. This relies on exactly
                        // one image being appended for each item.
                        item.ImageIndex = this.imageListPartMessage.Images.Count - 1;

                        this.listViewPartMessage.Items.Add(item);
                    }
                }
            }            
        }

        /// <summary>
        /// Encodes one file, stores the encoded text in the part cache, and adds a list entry whose
        /// tag is all that createMessage needs to rebuild the part. An empty path adds nothing and
        /// shows no message.
        /// </summary>
        private void addAttachment(string filePath, AwContentTransferEncodingType fileEncodingType)
        {
            ListViewItem item = new ListViewItem();
            AppPartMessageListViewItemTag tag = new AppPartMessageListViewItemTag();

            string fileEncodeText = "";

            if (filePath != "")
            {
                string fileName = Path.GetFileName(filePath);

                // A failure to load the icon is ignored and the attachment is still added.
                try
                {
                    this.imageListPartMessage.Images.Add(AwIcon.GetIcon(filePath));
                }
                catch
                {
                }

                // If encoding fails, the user is told and nothing is cached or listed.
                try
                {
                    fileEncodeText = AwMessageProcessing.ConvertFileToFoldedEncodedText(filePath, fileEncodingType);
                }
                catch
                {
                    string str =
@"Was not able to add attachment.    ";

                    MessageBox.Show(str, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                // The cache id is a hash of the encoded text, so the same content with the same
                // encoding maps to the same cache file each time.
                string cacheId = AwHash.GetHashString(fileEncodeText, Encoding.ASCII);
                string temp = AppCommon.GetSrcMessagePartCachePath(cacheId);
                AwFileProcessing.WriteText(temp, Encoding.ASCII, fileEncodeText);

                tag.Type = "";
                tag.FileName = fileName;
                // Only Base64 and Quoted-Printable are recorded in the tag. Any other type leaves
                // it empty, and createMessage then uses the default attachment encoding.
                switch (fileEncodingType)
                {
                    case AwContentTransferEncodingType.Base64:
                        tag.Encoding = "base64";
                        break;
                    case AwContentTransferEncodingType.Quoted_Printable:
                        tag.Encoding = "quoted-printable";
                        break;
                    default:
                        tag.Encoding = "";
                        break;
                }

                tag.CacheId = cacheId;

                item.Text = Path.GetFileNameWithoutExtension(tag.FileName);
                item.Tag = tag;
                item.ImageIndex = this.imageListPartMessage.Images.Count - 1;

                this.listViewPartMessage.Items.Add(item);
            }
        }

        /// <summary>
        /// Builds the complete message from the fields, the body and the listed attachments, and
        /// writes it to the path for _messageDataId. The eml flag is passed through to the path
        /// lookup: FormMailEdit_FormClosing passes true, and the attachment commands pass false
        /// before they open or save parts.
        /// </summary>
        private void createMessage(bool eml)
        {
            AwMessageWrite message = new AwMessageWrite(AppCommon.CharsetEnc, AppCommon.FieldEncodingType, AppCommon.ParameterEncodingType, AppCommon.ContentTransferEncodingType);

            string now = "";
            // The "r" format ends in "GMT" but does not convert DateTime.Now to UTC. Putting the
            // local offset in place of "GMT" therefore labels the local time correctly; an offset
            // of +09:00 becomes "+0900".
            now = DateTime.Now.ToString("r");
            string diffUT = DateTime.Now.ToString("zzz").Replace(":", "");
            string date = now.Replace("GMT", diffUT);
            string from = "";

            // From is a quoted display name plus the angle-bracketed address when both are set,
            // and the bare address when only the address is set. Without an address it is empty
            // even if a name exists.
            if (AppCommon.FromName     != "" &&
                AppCommon.FromAddress  != "")
            {
                from = "\"" + AppCommon.FromName + "\" <" + AppCommon.FromAddress + ">";
            }
            else
            {
                if (AppCommon.FromAddress != "")
                {
                    from = AppCommon.FromAddress;
                }
                else
                {
                    from = "";
                }
            }

            string domain = "";
            // The domain keeps the @ sign, taken from the first "@" onward. An address without "@"
            // is prefixed with one, and an empty address gives no domain, so the Message-Id is
            // then just "<guid>".
            int index = AppCommon.FromAddress.IndexOf("@");
            if (0 <= index)
            {
                domain = AppCommon.FromAddress.Substring(index).Trim();
            }
            else
            {
                if (AppCommon.FromAddress.Trim() != "")
                {
                    domain = "@" + AppCommon.FromAddress;
                }
            }

            string message_id = "<" + Guid.NewGuid().ToString() + domain + ">";

            message.Header.Date        = date;
            message.Header.From        = from;
            message.Header.Subject     = this.textSubject.Text;
            message.Header.Sender      = "";
            message.Header.To          = this.textTo.Text;
            message.Header.Cc          = this.textCc.Text;
            message.Header.Bcc         = this.textBcc.Text;
            message.Header.Reply_To    = "";
            message.Header.Message_Id  = message_id;
            message.Header.In_Reply_To = this._in_Reply_To;
            message.Header.References  = this._references;

            System.Reflection.Assembly myAssembly = System.Reflection.Assembly.GetEntryAssembly();
            Version myVersion = myAssembly.GetName().Version;
            // X-Mailer carries the version of the entry assembly.
            message.Header.AddField("X-Mailer: MailMgr " + myVersion.ToString());
            

            // RichTextBox text separates lines with "\n"; these are turned into CRLF for the
            // message body.
            message.Body.DisplayText = this.richDisplayText.Text.Replace("\n", CRLF);
            for (int i = 0; i < this.listViewPartMessage.Items.Count; i++)
            {
                AppPartMessageListViewItemTag tag = (AppPartMessageListViewItemTag)this.listViewPartMessage.Items[i].Tag;
                string fileName = tag.FileName;
                // Round-tripping the name through the charset's bytes replaces any characters the
                // charset cannot encode before the name is made file-safe.
                byte[] sjisBytes = AppCommon.CharsetEnc.GetBytes(fileName);
                fileName = AppCommon.CharsetEnc.GetString(sjisBytes);
                fileName = AwFileProcessing.ConvertToAllowedFileName(fileName);

                string name     = "name=\"" + fileName + "\"";
                name = AwMessageProcessing.ConvertToFoldedEncodedParameter(name, AppCommon.CharsetEnc, AppCommon.ParameterEncodingType);

                string filename = "filename=\"" + fileName + "\"";
                filename = AwMessageProcessing.ConvertToFoldedEncodedParameter(filename, AppCommon.CharsetEnc, AppCommon.ParameterEncodingType);

                string header = "Content-Type: application/octet-stream;\r\n";
                header += " " + name + CRLF;

                header += "Content-Disposition: attachment;\r\n";
                header += " " + filename + CRLF;

                // The encoding stored in the tag takes priority. Without one, the application
                // default is used, and a default other than Base64 or Quoted-Printable throws.
                // That exception leaves the method before anything is written.
                if (tag.Encoding != null && tag.Encoding != "")
                {
                    header += "Content-Transfer-Encoding: " + tag.Encoding;
                }
                else
                {
                    switch (AppCommon.AttachmentEncodingType)
                    {
                        case AwContentTransferEncodingType.Base64:
                            header += "Content-Transfer-Encoding: base64";
                            break;
                        case AwContentTransferEncodingType.Quoted_Printable:
                            header += "Content-Transfer-Encoding: quoted-printable";
                            break;
                        default:
                            throw new Exception("Please select Base64 or Quoted-Printable.    ");
                    }
                }

                string partPath = AppCommon.GetSrcMessagePartCachePath(tag.CacheId);
                string str = AwFileProcessing.ReadText(partPath, AppCommon.CharsetEnc);

                // Each part is its header lines, a blank line and the cached encoded text, read
                // with the application charset.
                message.Body.AddPartMessage(header + CRLF + CRLF + str);
            }

            string filepath = AppCommon.GetSrcMessagePath(_messageDataId, eml);
            AwFileProcessing.WriteText(filepath, AppCommon.CharsetEnc, message.GetMessage());
            message = null;
        }

        /// <summary>
        /// Compares the current fields with the snapshot taken in FormMailEdit_Load. Attachments
        /// count as changed only through _attachmentChanged.
        /// </summary>
        private bool getStateMessageChanged()
        {
            if (this._oldTo          != this.textTo.Text)          return true;
            if (this._oldCc          != this.textCc.Text)          return true;
            if (this._oldBcc         != this.textBcc.Text)         return true;
            if (this._oldSubject     != this.textSubject.Text)     return true;
            if (this._oldDisplayText != this.richDisplayText.Text) return true;
            if (this._attachmentChanged == true)                   return true;
            return false;
        }

        /// <summary>
        /// Normalizes the separators of an address list to ", " and trims leading and trailing spaces and commas.
        /// </summary>
        private string getCorrectAddressesText(string srcAddressesText)
        {
            // Example: "a;  b :c," first becomes "a; b :c,", then "a, b ,c,", then "a,b,c,", then
            // "a, b, c, ", and trimming leaves "a, b, c". Every ":" is treated as a separator, the
            // same as ";" and ",".
            string dstAddressesText = srcAddressesText;

            // Runs until no double space remains, so a run of any length shrinks to one space.
            while (0 <= dstAddressesText.IndexOf("  "))
            {
                dstAddressesText = dstAddressesText.Replace("  ", " ");
            }

            dstAddressesText = dstAddressesText.Replace(";", ",");
            dstAddressesText = dstAddressesText.Replace(":", ",");

            dstAddressesText = dstAddressesText.Replace(" ,", ",");
            dstAddressesText = dstAddressesText.Replace(", ", ",");
            dstAddressesText = dstAddressesText.Replace(",", ", ");

            // Spaces are trimmed before commas, so a trailing ", " is removed completely.
            dstAddressesText = dstAddressesText.Trim(' ').Trim(',');
            return dstAddressesText;
        }

        /// <summary>
        /// A new blank message: a new data id, no target node, and the Normal type.
        /// </summary>
        public FormMailEdit()
        {
            InitializeComponent();

            this._messageDataId = Guid.NewGuid();
            this._messageNodeId = Guid.Empty;

            this._messageType = AppMessageType.Normal;
        }

        /// <summary>
        /// An empty source id is replaced by a new one. The id has to be known before Load, which
        /// checks whether a source file exists for it.
        /// </summary>
        public FormMailEdit(Guid srcId, Guid nodeId, AppMessageType messageType)
        {
            InitializeComponent();

            if (srcId == Guid.Empty)
                srcId = Guid.NewGuid();
            this._messageDataId = srcId;
            this._messageNodeId = nodeId;

            this._messageType = messageType;
        }

        /// <summary>
        /// Setting this after Load has no effect on the loaded content, but it does change where
        /// createMessage writes.
        /// </summary>
        public Guid SrcId
        {
            get { return this._messageDataId; }
            set { this._messageDataId = value; }
        }

        /// <summary>
        /// Values set before the form loads are overwritten by setupMessage when a source exists.
        /// They are also part of the Load snapshot, so preset recipients alone do not count as an
        /// edit.
        /// </summary>
        public string To
        {
            get { return this.textTo.Text; }
            set { this.textTo.Text = value; }
        }

        public string Cc
        {
            get { return this.textCc.Text; }
            set { this.textCc.Text = value; }
        }

        public string Bcc
        {
            get { return this.textBcc.Text; }
            set { this.textBcc.Text = value; }
        }

        //-------------------- Events --------------------
        private void FormMailEdit_Load(object sender, EventArgs e)
        {
            // Restores the window position and size that FormMailEdit_FormClosing saves.
            AwFormSetting formSetting = new AwFormSetting();
            formSetting.RestoreLocation(this);
            formSetting.RestoreSize(this);

            // setupMessage runs only when a source file exists for the id. A new id leaves the
            // fields empty, apart from any preset recipients.
            if (AppCommon.GetSrcMessageExists(this._messageDataId, true))
            {
                this.setupMessage();
            }

            // The snapshot comes after setupMessage, so only later edits make
            // getStateMessageChanged true.
            this._oldTo = this.textTo.Text;
            this._oldCc = this.textCc.Text;
            this._oldBcc = this.textBcc.Text;
            this._oldSubject = this.textSubject.Text;
            this._oldDisplayText = this.richDisplayText.Text;

            this.richDisplayText.ContextMenuStrip = this._cmenuDisplayText;
            this.listViewPartMessage.ContextMenuStrip = this._cmenuAttachmentListView;
            

            this.setupMenu();

            this.setupControlStateForCurrentEdition();
        }

        /// <summary>
        /// Saves the window settings and, for a message bound for Send, marks its row as permitted
        /// to send. It then either leaves without writing, asks the user, or writes the message,
        /// rebuilds its cache and updates the data store. Send and Draft reach the write step
        /// directly through _saveButtonPushed.
        /// </summary>
        private void FormMailEdit_FormClosing(object sender, FormClosingEventArgs e)
        {
            AwFormSetting formSetting = new AwFormSetting();
            formSetting.SaveLocation(this);
            formSetting.SaveSize(this);

            System.Data.DataRow row;

            // The permission flag is set before the prompt below, so it is already stored even
            // when the user cancels closing. The row is looked up by _messageDataId, which for a
            // reply or forward is the new id.
            if (this._messageNodeId == AppSystemNodeId.Send)
            {
                row = AppCommon.DvMd1.Table.Rows.Find(this._messageDataId);
                if (row != null)
                {
                    row["md1_permitsend"] = true;

                    AppCommon.DbExDataMd1.Update();
                }
                row = null;
            }

            if (_saveButtonPushed == false)
            {
                if (this.getStateMessageChanged() == false)
                {// メッセージは変更されていない場合は処理しない。
                    return;
                }

                string str = "";

                // The Draft target is assigned before asking, so after Cancel the form stays open
                // with Draft as its node.
                if (this._messageNodeId == Guid.Empty)
                {
                    this._messageNodeId = AppSystemNodeId.Draft;
                    str =
@"Do you save this message to the draft?    ";
                }
                else
                {
                    str =
@"Do you save this message?    ";
                }

                DialogResult d = MessageBox.Show(str, "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information);

                switch (d)
                {
                    // Yes falls through to the save code below. No closes without saving, and
                    // Cancel keeps the form open.
                    case DialogResult.Yes:
                        break;
                    case DialogResult.No:
                        return;
                    case DialogResult.Cancel:
                        e.Cancel = true;
                        return;
                }
            }

            Cursor.Current = Cursors.WaitCursor;

            // The message is written first so the encoding lookup and cache rebuild below read the
            // new file and not an older one.
            this.createMessage(true);
            Encoding messageEncoding = AppCommon.GetSrcMessageEncoding(this._messageDataId, true);
            if (messageEncoding == null)
                messageEncoding = AppCommon.CharsetEnc;
            AppCommon.CreateCacheMessage(this._messageDataId, true, messageEncoding);

            AppCommon.SetupMdbDataFromSrcMessage(this._messageDataId, true, AppCommon.CharsetEnc, this._messageNodeId);

            // Signals elsewhere in the application that its controls need refreshing.
            AppCommon.NeedControlsUpdate = true;

            Cursor.Current = Cursors.Default;

        }

        /// <summary>
        /// Menus are rebuilt on each activation because the focus and selection may have changed
        /// while another window was active.
        /// </summary>
        private void FormMailEdit_Activated(object sender, EventArgs e)
        {
            this.setupMenu();

            this.setupControlStateForCurrentEdition();

        }



        private void menuFileClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// The text box is disabled while undoing, and its caret and scroll position are saved
        /// before the undo and restored after it, so the view stays where it was.
        /// </summary>
        private void menuEditUndo_Click(object sender, EventArgs e)
        {
            this.richDisplayText.Enabled = false;

            Point point = AwControlUtility.GetPoint(this.richDisplayText);
            int selectIndex = this.richDisplayText.SelectionStart;

            this.richDisplayText.Undo();

            // When one undo step leaves the box empty, a second step runs, so an undo never ends
            // on an empty text.
            if (this.richDisplayText.Text == "")
            {
                this.richDisplayText.Undo();
            }

            // The old caret index is restored with no selection. If the text got shorter, the
            // index is applied to the shorter text.
            this.richDisplayText.SelectionStart = selectIndex;
            this.richDisplayText.SelectionLength = 0;
            AwControlUtility.SetPoint(this.richDisplayText, point);

            this.richDisplayText.Enabled = true;
        }

        /// <summary>
        /// Mirrors menuEditUndo_Click, including the second step when the box would be left empty.
        /// </summary>
        private void menuEditRedo_Click(object sender, EventArgs e)
        {
            this.richDisplayText.Enabled = false;
            
            Point point = AwControlUtility.GetPoint(this.richDisplayText);
            int selectIndex = this.richDisplayText.SelectionStart;

            this.richDisplayText.Redo();

            if (this.richDisplayText.Text == "")
            {
                this.richDisplayText.Redo();
            }

            this.richDisplayText.SelectionStart = selectIndex;
            this.richDisplayText.SelectionLength = 0;
            AwControlUtility.SetPoint(this.richDisplayText, point);

            this.richDisplayText.Enabled = true;
       }

        private void menuEditAdjustAllLeave_Click(object sender, EventArgs e)
        {

        }

        private void menuEditAdjustAllDelete_Click(object sender, EventArgs e)
        {

        }

        private void menuEditAdjustSelectedLfLeave_Click(object sender, EventArgs e)
        {

        }

        private void menuEditAdjustSelectedLfDelete_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Checks that there is a recipient and a subject, then closes through
        /// FormMailEdit_FormClosing with the Send node, which saves the message and marks it for
        /// sending.
        /// </summary>
        private void menuMailSaveSend_Click(object sender, EventArgs e)
        {
            // The To check trims spaces first, but the subject check below does not, so a subject
            // of only spaces passes.
            if (this.textTo.Text.Trim() == "")
            {
                string str =
@"Please set a destination.    ";

                MessageBox.Show(str, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
                this.textTo.Focus();
                return;
            }
            if (this.textSubject.Text == "")
            {
                string str =
@"Please set a subject.    ";

                MessageBox.Show(str, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
                this.textSubject.Focus();
                return;
            }

            this._messageNodeId = AppSystemNodeId.Send;
            this._saveButtonPushed = true;
            // Close runs FormMailEdit_FormClosing synchronously, so the message is written before
            // the main form is activated.
            this.Close();
            AppCommon.MainForm.Activate();
        }

        /// <summary>
        /// Saves without any checks and targets the Draft node.
        /// </summary>
        private void menuMailSaveDraft_Click(object sender, EventArgs e)
        {
            this._messageNodeId = AppSystemNodeId.Draft;
            this._saveButtonPushed = true;
            this.Close();
            AppCommon.MainForm.Activate();
        }

        private void menuMailAttachFile_Click(object sender, EventArgs e)
        {
            // A cancelled dialog is taken to return null, which adds nothing.
            string[] filePaths = AwFileDialog.GetOpenFileNames("Attach Files", "", "");

            Cursor.Current = Cursors.WaitCursor;

            if (filePaths != null)
            {
                for (int i = 0; i < filePaths.Length; i++)
                {
                    this.addAttachment(filePaths[i], AppCommon.AttachmentEncodingType);
                    // The flag is set for each selected file even when addAttachment fails for it.
                    this._attachmentChanged = true;
                }
            }

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// The message is written with the eml flag false before each selected attachment is opened
        /// from it, so attachments added since loading are included.
        /// </summary>
        private void menuMailOpenAttachment_Click(object sender, EventArgs e)
        {
            if (this.listViewPartMessage.SelectedItems.Count == 0)
            {
                string str =
@"Please select a file.    ";

                MessageBox.Show(str, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            Cursor.Current = Cursors.WaitCursor;

            this.createMessage(false);

            for (int i = 0; i < this.listViewPartMessage.SelectedItems.Count; i++)
            {
                AppCommon.OpenAttachment(this._messageDataId, false,  (AppPartMessageListViewItemTag)this.listViewPartMessage.SelectedItems[i].Tag);
            }

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Follows the same order as menuMailOpenAttachment_Click: write the message with the eml
        /// flag false, then save each selected part from it.
        /// </summary>
        private void menuMailSaveAttachment_Click(object sender, EventArgs e)
        {
            if (this.listViewPartMessage.SelectedItems.Count == 0)
            {
                string str =
@"Please select a file.    ";

                MessageBox.Show(str, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            Cursor.Current = Cursors.WaitCursor;

            this.createMessage(false);

            for (int i = 0; i < this.listViewPartMessage.SelectedItems.Count; i++)
            {
                AppCommon.SaveAttachment(this._messageDataId, false, (AppPartMessageListViewItemTag)this.listViewPartMessage.SelectedItems[i].Tag);
            }

            Cursor.Current = Cursors.Default;
        }

        private void menuMailDeleteAttachment_Click(object sender, EventArgs e)
        {
            // The index advances only when an item stays, because a removal shifts later items
            // down. With [A selected, B selected, C], A and B are removed at index 0 and then C
            // moves the index to 1.
            for (int i = 0; i < this.listViewPartMessage.Items.Count; )
            {
                if (this.listViewPartMessage.Items[i].Selected == true)
                {
                    this.listViewPartMessage.Items[i].Remove();
                    this._attachmentChanged = true;
                }
                else
                {
                    i++;
                }

            }
        }

        private void menuMailSgn_Click(object sender, EventArgs e)
        {

        }

        private void menuMailSgnSub_Click(object sender, EventArgs e)
        {

        }

        private void menuToolAddressBook_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// All three address boxes are normalized the same way as their Leave handlers do, so the
        /// fields are normalized before a save even if focus never left a box.
        /// </summary>
        private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            this.textTo.Text  = this.getCorrectAddressesText(this.textTo.Text);
            this.textCc.Text  = this.getCorrectAddressesText(this.textCc.Text);
            this.textBcc.Text = this.getCorrectAddressesText(this.textBcc.Text);

            // The case numbers are positions in the toolbar and include the separators at 2 and 4,
            // so adding or moving toolbar items shifts these cases.
            switch (toolStrip1.Items.IndexOf(e.ClickedItem))
            {
                case 0:
                    //---- Save to Send ----
                    this.menuMailSaveSend_Click(null, null);
                    break;
                case 1:
                    //---- Save to Draft ----
                    this.menuMailSaveDraft_Click(null, null);
                    break;
                case 3:
                    //---- Attach File ----
                    this.menuMailAttachFile_Click(null, null);
                    break;
                case 5:
                    //---- Undo ----
                    this.menuEditUndo_Click(null, null);
                    break;
                case 6:
                    //---- Redo ----
                    this.menuEditRedo_Click(null, null);
                    break;
                default:
                    break;
            }
        }

        private void buttonTo_Click(object sender, EventArgs e)
        {
            
        }

        private void buttonCc_Click(object sender, EventArgs e)
        {
            
        }

        private void buttonBcc_Click(object sender, EventArgs e)
        {
            
        }

        /// <summary>
        /// Normalizes the recipients when focus leaves the box; the Cc and Bcc boxes do the same.
        /// </summary>
        private void textTo_Leave(object sender, EventArgs e)
        {
            this.textTo.Text = this.getCorrectAddressesText(this.textTo.Text);
        }

        private void textCc_Leave(object sender, EventArgs e)
        {
            this.textCc.Text = this.getCorrectAddressesText(this.textCc.Text);
        }

        private void textBcc_Leave(object sender, EventArgs e)
        {
            this.textBcc.Text = this.getCorrectAddressesText(this.textBcc.Text);
        }

        private void listViewPartMessage_KeyDown(object sender, KeyEventArgs e)
        {
            // The Delete key removes all selected attachments through the same handler as the
            // menu.
            if (e.KeyCode == Keys.Delete)
            {
                this.menuMailDeleteAttachment_Click(null, null);
            }
        }

        /// <summary>
        /// The attachment commands depend on the selection, so menus are rebuilt on each change.
        /// </summary>
        private void listViewPartMessage_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.setupMenu();

            this.setupControlStateForCurrentEdition();
        }

        /// <summary>
        /// A double click opens the selected attachments, and shows a message when none is
        /// selected.
        /// </summary>
        private void listViewPartMessage_DoubleClick(object sender, EventArgs e)
        {
            this.menuMailOpenAttachment_Click(null, null);
        }

        /// <summary>
        /// Leaving the list disables the attachment commands, since setupMenu requires the list to
        /// have focus.
        /// </summary>
        private void listViewPartMessage_Leave(object sender, EventArgs e)
        {
            this.setupMenu();

            this.setupControlStateForCurrentEdition();
        }

        private void listViewPartMessage_DragEnter(object sender, DragEventArgs e)
        {

        }

        private void listViewPartMessage_DragDrop(object sender, DragEventArgs e)
        {

        }
    }
}
