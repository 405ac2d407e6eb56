namespace MailMgr
{
    partial class FormMailEdit
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMailEdit));
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.menuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.menuFileClose = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEdit = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditUndo = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditRedo = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditLine1 = new System.Windows.Forms.ToolStripSeparator();
            this.menuEditAdjustAll = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditAdjustAllLeave = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditAdjustAllDelete = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditAdjustSelected = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditAdjustSelectedLfLeave = new System.Windows.Forms.ToolStripMenuItem();
            this.menuEditAdjustSelectedLfDelete = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMail = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMailSaveSend = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMailSaveDraft = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMailLine1 = new System.Windows.Forms.ToolStripSeparator();
            this.menuMailAttachFile = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMailOpenAttachment = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMailSaveAttachment = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMailDeleteAttachment = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMailLine2 = new System.Windows.Forms.ToolStripSeparator();
            this.menuMailSgn = new System.Windows.Forms.ToolStripMenuItem();
            this.menuMailSelectedSgn = new System.Windows.Forms.ToolStripMenuItem();
            this.menuTool = new System.Windows.Forms.ToolStripMenuItem();
            this.menuToolAddressBook = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton2 = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButton3 = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButton4 = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton5 = new System.Windows.Forms.ToolStripButton();
            this.panel1 = new System.Windows.Forms.Panel();
            this.richDisplayText = new System.Windows.Forms.RichTextBox();
            this.listViewPartMessage = new System.Windows.Forms.ListView();
            this.imageListPartMessage = new System.Windows.Forms.ImageList(this.components);
            this.textTo = new System.Windows.Forms.TextBox();
            this.buttonTo = new System.Windows.Forms.Button();
            this.textCc = new System.Windows.Forms.TextBox();
            this.textBcc = new System.Windows.Forms.TextBox();
            this.textSubject = new System.Windows.Forms.TextBox();
            this.labelSubject = new System.Windows.Forms.Label();
            this.buttonCc = new System.Windows.Forms.Button();
            this.buttonBcc = new System.Windows.Forms.Button();
            this.menuStrip1.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuFile,
            this.menuEdit,
            this.menuMail,
            this.menuTool});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(742, 24);
            this.menuStrip1.TabIndex = 0;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // menuFile
            // 
            this.menuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuFileClose});
            this.menuFile.Name = "menuFile";
            this.menuFile.Size = new System.Drawing.Size(211, 20);
            this.menuFile.Text = "&File";
            // 
            // menuFileClose
            // 
            this.menuFileClose.Name = "menuFileClose";
            this.menuFileClose.Size = new System.Drawing.Size(271, 22);
            this.menuFileClose.Text = "&Close";
            this.menuFileClose.Click += new System.EventHandler(this.menuFileClose_Click);
            // 
            // menuEdit
            // 
            this.menuEdit.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuEditUndo,
            this.menuEditRedo,
            this.menuEditLine1,
            this.menuEditAdjustAll,
            this.menuEditAdjustSelected});
            this.menuEdit.Name = "menuEdit";
            this.menuEdit.Size = new System.Drawing.Size(202, 20);
            this.menuEdit.Text = "&Edit";
            // 
            // menuEditUndo
            // 
            this.menuEditUndo.Name = "menuEditUndo";
            this.menuEditUndo.Size = new System.Drawing.Size(440, 22);
            this.menuEditUndo.Text = "&Undo";
            this.menuEditUndo.Click += new System.EventHandler(this.menuEditUndo_Click);
            // 
            // menuEditRedo
            // 
            this.menuEditRedo.Name = "menuEditRedo";
            this.menuEditRedo.Size = new System.Drawing.Size(440, 22);
            this.menuEditRedo.Text = "&Redo";
            this.menuEditRedo.Click += new System.EventHandler(this.menuEditRedo_Click);
            // 
            // menuEditLine1
            // 
            this.menuEditLine1.Name = "menuEditLine1";
            this.menuEditLine1.Size = new System.Drawing.Size(437, 6);
            // 
            // menuEditAdjustAll
            // 
            this.menuEditAdjustAll.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuEditAdjustAllLeave,
            this.menuEditAdjustAllDelete});
            this.menuEditAdjustAll.Name = "menuEditAdjustAll";
            this.menuEditAdjustAll.Size = new System.Drawing.Size(440, 22);
            this.menuEditAdjustAll.Text = "Adjust &All Text";
            // 
            // menuEditAdjustAllLeave
            // 
            this.menuEditAdjustAllLeave.Name = "menuEditAdjustAllLeave";
            this.menuEditAdjustAllLeave.Size = new System.Drawing.Size(452, 22);
            this.menuEditAdjustAllLeave.Text = "Adjust - &Keep Line Breaks";
            this.menuEditAdjustAllLeave.Click += new System.EventHandler(this.menuEditAdjustAllLeave_Click);
            // 
            // menuEditAdjustAllDelete
            // 
            this.menuEditAdjustAllDelete.Name = "menuEditAdjustAllDelete";
            this.menuEditAdjustAllDelete.Size = new System.Drawing.Size(452, 22);
            this.menuEditAdjustAllDelete.Text = "Adjust - &Delete Line Breaks";
            this.menuEditAdjustAllDelete.Click += new System.EventHandler(this.menuEditAdjustAllDelete_Click);
            // 
            // menuEditAdjustSelected
            // 
            this.menuEditAdjustSelected.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuEditAdjustSelectedLfLeave,
            this.menuEditAdjustSelectedLfDelete});
            this.menuEditAdjustSelected.Name = "menuEditAdjustSelected";
            this.menuEditAdjustSelected.Size = new System.Drawing.Size(440, 22);
            this.menuEditAdjustSelected.Text = "Adjust &Selected Text";
            // 
            // menuEditAdjustSelectedLfLeave
            // 
            this.menuEditAdjustSelectedLfLeave.Name = "menuEditAdjustSelectedLfLeave";
            this.menuEditAdjustSelectedLfLeave.Size = new System.Drawing.Size(452, 22);
            this.menuEditAdjustSelectedLfLeave.Text = "Adjust - &Keep Line Breaks";
            this.menuEditAdjustSelectedLfLeave.Click += new System.EventHandler(this.menuEditAdjustSelectedLfLeave_Click);
            // 
            // menuEditAdjustSelectedLfDelete
            // 
            this.menuEditAdjustSelectedLfDelete.Name = "menuEditAdjustSelectedLfDelete";
            this.menuEditAdjustSelectedLfDelete.Size = new System.Drawing.Size(452, 22);
            this.menuEditAdjustSelectedLfDelete.Text = "Adjust - &Delete Line Breaks";
            this.menuEditAdjustSelectedLfDelete.Click += new System.EventHandler(this.menuEditAdjustSelectedLfDelete_Click);
            // 
            // menuMail
            // 
            this.menuMail.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuMailSaveSend,
            this.menuMailSaveDraft,
            this.menuMailLine1,
            this.menuMailAttachFile,
            this.menuMailOpenAttachment,
            this.menuMailSaveAttachment,
            this.menuMailDeleteAttachment,
            this.menuMailLine2,
            this.menuMailSgn,
            this.menuMailSelectedSgn});
            this.menuMail.Name = "menuMail";
            this.menuMail.Size = new System.Drawing.Size(209, 20);
            this.menuMail.Text = "&Mail";
            // 
            // menuMailSaveSend
            // 
            this.menuMailSaveSend.Name = "menuMailSaveSend";
            this.menuMailSaveSend.Size = new System.Drawing.Size(429, 22);
            this.menuMailSaveSend.Text = "Save to &Send";
            this.menuMailSaveSend.Click += new System.EventHandler(this.menuMailSaveSend_Click);
            // 
            // menuMailSaveDraft
            // 
            this.menuMailSaveDraft.Name = "menuMailSaveDraft";
            this.menuMailSaveDraft.Size = new System.Drawing.Size(429, 22);
            this.menuMailSaveDraft.Text = "Save to &Draft";
            this.menuMailSaveDraft.Click += new System.EventHandler(this.menuMailSaveDraft_Click);
            // 
            // menuMailLine1
            // 
            this.menuMailLine1.Name = "menuMailLine1";
            this.menuMailLine1.Size = new System.Drawing.Size(426, 6);
            // 
            // menuMailAttachFile
            // 
            this.menuMailAttachFile.Name = "menuMailAttachFile";
            this.menuMailAttachFile.Size = new System.Drawing.Size(429, 22);
            this.menuMailAttachFile.Text = "&Attach Files";
            this.menuMailAttachFile.Click += new System.EventHandler(this.menuMailAttachFile_Click);
            // 
            // menuMailOpenAttachment
            // 
            this.menuMailOpenAttachment.Name = "menuMailOpenAttachment";
            this.menuMailOpenAttachment.Size = new System.Drawing.Size(429, 22);
            this.menuMailOpenAttachment.Text = "&Open Attachments";
            this.menuMailOpenAttachment.Click += new System.EventHandler(this.menuMailOpenAttachment_Click);
            // 
            // menuMailSaveAttachment
            // 
            this.menuMailSaveAttachment.Name = "menuMailSaveAttachment";
            this.menuMailSaveAttachment.Size = new System.Drawing.Size(429, 22);
            this.menuMailSaveAttachment.Text = "Sa&ve Attachments";
            this.menuMailSaveAttachment.Click += new System.EventHandler(this.menuMailSaveAttachment_Click);
            // 
            // menuMailDeleteAttachment
            // 
            this.menuMailDeleteAttachment.Name = "menuMailDeleteAttachment";
            this.menuMailDeleteAttachment.Size = new System.Drawing.Size(429, 22);
            this.menuMailDeleteAttachment.Text = "D&elete Attachments";
            this.menuMailDeleteAttachment.Click += new System.EventHandler(this.menuMailDeleteAttachment_Click);
            // 
            // menuMailLine2
            // 
            this.menuMailLine2.Name = "menuMailLine2";
            this.menuMailLine2.Size = new System.Drawing.Size(426, 6);
            // 
            // menuMailSgn
            // 
            this.menuMailSgn.Name = "menuMailSgn";
            this.menuMailSgn.Size = new System.Drawing.Size(429, 22);
            this.menuMailSgn.Text = "Add S&ignature";
            this.menuMailSgn.Click += new System.EventHandler(this.menuMailSgn_Click);
            // 
            // menuMailSelectedSgn
            // 
            this.menuMailSelectedSgn.Name = "menuMailSelectedSgn";
            this.menuMailSelectedSgn.Size = new System.Drawing.Size(429, 22);
            this.menuMailSelectedSgn.Text = "Add Se&lected Signature";
            // 
            // menuTool
            // 
            this.menuTool.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuToolAddressBook});
            this.menuTool.Name = "menuTool";
            this.menuTool.Size = new System.Drawing.Size(215, 20);
            this.menuTool.Text = "&Tools";
            // 
            // menuToolAddressBook
            // 
            this.menuToolAddressBook.Name = "menuToolAddressBook";
            this.menuToolAddressBook.Size = new System.Drawing.Size(332, 22);
            this.menuToolAddressBook.Text = "&Address Book";
            this.menuToolAddressBook.Click += new System.EventHandler(this.menuToolAddressBook_Click);
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton1,
            this.toolStripButton2,
            this.toolStripSeparator1,
            this.toolStripButton3,
            this.toolStripSeparator2,
            this.toolStripButton4,
            this.toolStripButton5});
            this.toolStrip1.Location = new System.Drawing.Point(0, 24);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(742, 25);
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
            this.toolStripButton1.Text = "Save to Send";
            // 
            // toolStripButton2
            // 
            this.toolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton2.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton2.Image")));
            this.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton2.Name = "toolStripButton2";
            this.toolStripButton2.Size = new System.Drawing.Size(23, 22);
            this.toolStripButton2.Text = "Save to Draft";
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButton3
            // 
            this.toolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton3.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton3.Image")));
            this.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton3.Name = "toolStripButton3";
            this.toolStripButton3.Size = new System.Drawing.Size(23, 22);
            this.toolStripButton3.Text = "Attach File";
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButton4
            // 
            this.toolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton4.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton4.Image")));
            this.toolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton4.Name = "toolStripButton4";
            this.toolStripButton4.Size = new System.Drawing.Size(23, 22);
            this.toolStripButton4.Text = "Undo";
            // 
            // toolStripButton5
            // 
            this.toolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton5.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton5.Image")));
            this.toolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton5.Name = "toolStripButton5";
            this.toolStripButton5.Size = new System.Drawing.Size(23, 22);
            this.toolStripButton5.Text = "Redo";
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panel1.Controls.Add(this.richDisplayText);
            this.panel1.Controls.Add(this.listViewPartMessage);
            this.panel1.Location = new System.Drawing.Point(2, 145);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(738, 369);
            this.panel1.TabIndex = 10;
            // 
            // richDisplayText
            // 
            this.richDisplayText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.richDisplayText.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.richDisplayText.DetectUrls = false;
            this.richDisplayText.Location = new System.Drawing.Point(0, 0);
            this.richDisplayText.Name = "richDisplayText";
            this.richDisplayText.Size = new System.Drawing.Size(734, 328);
            this.richDisplayText.TabIndex = 0;
            this.richDisplayText.Text = "";
            // 
            // listViewPartMessage
            // 
            this.listViewPartMessage.AllowDrop = true;
            this.listViewPartMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.listViewPartMessage.BackColor = System.Drawing.SystemColors.Control;
            this.listViewPartMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.listViewPartMessage.HideSelection = false;
            this.listViewPartMessage.Location = new System.Drawing.Point(0, 331);
            this.listViewPartMessage.Name = "listViewPartMessage";
            this.listViewPartMessage.Size = new System.Drawing.Size(734, 34);
            this.listViewPartMessage.SmallImageList = this.imageListPartMessage;
            this.listViewPartMessage.TabIndex = 1;
            this.listViewPartMessage.UseCompatibleStateImageBehavior = false;
            this.listViewPartMessage.View = System.Windows.Forms.View.List;
            this.listViewPartMessage.SelectedIndexChanged += new System.EventHandler(this.listViewPartMessage_SelectedIndexChanged);
            this.listViewPartMessage.DoubleClick += new System.EventHandler(this.listViewPartMessage_DoubleClick);
            this.listViewPartMessage.Leave += new System.EventHandler(this.listViewPartMessage_Leave);
            this.listViewPartMessage.DragDrop += new System.Windows.Forms.DragEventHandler(this.listViewPartMessage_DragDrop);
            this.listViewPartMessage.DragEnter += new System.Windows.Forms.DragEventHandler(this.listViewPartMessage_DragEnter);
            this.listViewPartMessage.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewPartMessage_KeyDown);
            // 
            // imageListPartMessage
            // 
            this.imageListPartMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.imageListPartMessage.ImageSize = new System.Drawing.Size(16, 16);
            this.imageListPartMessage.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // textTo
            // 
            this.textTo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textTo.Location = new System.Drawing.Point(60, 53);
            this.textTo.Name = "textTo";
            this.textTo.Size = new System.Drawing.Size(679, 19);
            this.textTo.TabIndex = 3;
            this.textTo.Leave += new System.EventHandler(this.textTo_Leave);
            // 
            // buttonTo
            // 
            this.buttonTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonTo.Location = new System.Drawing.Point(3, 53);
            this.buttonTo.Name = "buttonTo";
            this.buttonTo.Size = new System.Drawing.Size(54, 19);
            this.buttonTo.TabIndex = 2;
            this.buttonTo.Text = "To";
            this.buttonTo.Click += new System.EventHandler(this.buttonTo_Click);
            // 
            // textCc
            // 
            this.textCc.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textCc.Location = new System.Drawing.Point(60, 76);
            this.textCc.Name = "textCc";
            this.textCc.Size = new System.Drawing.Size(679, 19);
            this.textCc.TabIndex = 5;
            this.textCc.Leave += new System.EventHandler(this.textCc_Leave);
            // 
            // textBcc
            // 
            this.textBcc.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textBcc.Location = new System.Drawing.Point(60, 99);
            this.textBcc.Name = "textBcc";
            this.textBcc.Size = new System.Drawing.Size(679, 19);
            this.textBcc.TabIndex = 7;
            this.textBcc.Leave += new System.EventHandler(this.textBcc_Leave);
            // 
            // textSubject
            // 
            this.textSubject.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textSubject.Location = new System.Drawing.Point(60, 122);
            this.textSubject.Name = "textSubject";
            this.textSubject.Size = new System.Drawing.Size(679, 19);
            this.textSubject.TabIndex = 9;
            // 
            // labelSubject
            // 
            this.labelSubject.Location = new System.Drawing.Point(3, 121);
            this.labelSubject.Name = "labelSubject";
            this.labelSubject.Size = new System.Drawing.Size(54, 19);
            this.labelSubject.TabIndex = 8;
            this.labelSubject.Text = "Subject";
            this.labelSubject.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // buttonCc
            // 
            this.buttonCc.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonCc.Location = new System.Drawing.Point(3, 76);
            this.buttonCc.Name = "buttonCc";
            this.buttonCc.Size = new System.Drawing.Size(54, 19);
            this.buttonCc.TabIndex = 4;
            this.buttonCc.Text = "Cc";
            this.buttonCc.Click += new System.EventHandler(this.buttonCc_Click);
            // 
            // buttonBcc
            // 
            this.buttonBcc.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonBcc.Location = new System.Drawing.Point(3, 99);
            this.buttonBcc.Name = "buttonBcc";
            this.buttonBcc.Size = new System.Drawing.Size(54, 19);
            this.buttonBcc.TabIndex = 6;
            this.buttonBcc.Text = "Bcc";
            this.buttonBcc.Click += new System.EventHandler(this.buttonBcc_Click);
            // 
            // FormMailEdit
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(742, 516);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.textTo);
            this.Controls.Add(this.buttonTo);
            this.Controls.Add(this.textCc);
            this.Controls.Add(this.textBcc);
            this.Controls.Add(this.textSubject);
            this.Controls.Add(this.labelSubject);
            this.Controls.Add(this.buttonCc);
            this.Controls.Add(this.buttonBcc);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.menuStrip1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.Name = "FormMailEdit";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Mail Edit";
            this.Load += new System.EventHandler(this.FormMailEdit_Load);
            this.Activated += new System.EventHandler(this.FormMailEdit_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormMailEdit_FormClosing);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem menuFile;
        private System.Windows.Forms.ToolStripMenuItem menuFileClose;
        private System.Windows.Forms.ToolStripMenuItem menuEdit;
        private System.Windows.Forms.ToolStripMenuItem menuEditUndo;
        private System.Windows.Forms.ToolStripMenuItem menuEditRedo;
        private System.Windows.Forms.ToolStripSeparator menuEditLine1;
        private System.Windows.Forms.ToolStripMenuItem menuEditAdjustAll;
        private System.Windows.Forms.ToolStripMenuItem menuEditAdjustAllLeave;
        private System.Windows.Forms.ToolStripMenuItem menuEditAdjustAllDelete;
        private System.Windows.Forms.ToolStripMenuItem menuEditAdjustSelected;
        private System.Windows.Forms.ToolStripMenuItem menuEditAdjustSelectedLfLeave;
        private System.Windows.Forms.ToolStripMenuItem menuEditAdjustSelectedLfDelete;
        private System.Windows.Forms.ToolStripMenuItem menuMail;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripMenuItem menuMailSaveSend;
        private System.Windows.Forms.ToolStripMenuItem menuMailSaveDraft;
        private System.Windows.Forms.ToolStripSeparator menuMailLine1;
        private System.Windows.Forms.ToolStripMenuItem menuMailAttachFile;
        private System.Windows.Forms.ToolStripMenuItem menuMailOpenAttachment;
        private System.Windows.Forms.ToolStripMenuItem menuMailSaveAttachment;
        private System.Windows.Forms.ToolStripMenuItem menuMailDeleteAttachment;
        private System.Windows.Forms.ToolStripSeparator menuMailLine2;
        private System.Windows.Forms.ToolStripMenuItem menuMailSgn;
        private System.Windows.Forms.ToolStripMenuItem menuMailSelectedSgn;
        private System.Windows.Forms.ToolStripMenuItem menuTool;
        private System.Windows.Forms.ToolStripMenuItem menuToolAddressBook;
        private System.Windows.Forms.ToolStripButton toolStripButton1;
        private System.Windows.Forms.ToolStripButton toolStripButton2;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton toolStripButton3;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton toolStripButton4;
        private System.Windows.Forms.ToolStripButton toolStripButton5;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.RichTextBox richDisplayText;
        private System.Windows.Forms.ListView listViewPartMessage;
        private System.Windows.Forms.TextBox textTo;
        private System.Windows.Forms.Button buttonTo;
        private System.Windows.Forms.TextBox textCc;
        private System.Windows.Forms.TextBox textBcc;
        private System.Windows.Forms.TextBox textSubject;
        private System.Windows.Forms.Label labelSubject;
        private System.Windows.Forms.Button buttonCc;
        private System.Windows.Forms.Button buttonBcc;
        private System.Windows.Forms.ImageList imageListPartMessage;
    }
}
