/*
 * A Windows Forms address book that loads every row of table "adrtbl" through AwDbExData and shows
 * them in a list view sorted by name, then email. Users can add, edit and delete entries, and can
 * copy selected entries into the To, Cc and Bcc list boxes. Each change to an entry is written
 * back with Update, and the list view is then rebuilt from the sorted view. The three recipient
 * lists are read and set as comma-separated text, and can be pushed into a FormMailEdit. Load must
 * run before any entry operation, because it creates _dbExData and _dv. Load restores the window
 * position and size, the column widths and the entry format from ini settings, and FormClosing
 * saves them.
 */
using System;
using System.Windows.Forms;

using Telsano.Utility;
using Telsano.Setting;
using Telsano.Data;
using Telsano.Mail;

namespace MailMgr
{
    /// <summary>
    /// FormAddressBook の概要の説明です。
    /// </summary>
    public class FormAddressBook : Form
    {
        // $BJQ?t(B         ----------------------
        private AwDbExData      _dbExData;
        /// <summary>
        /// Sorted view over the loaded table. The list view rows follow its order. It stays null
        /// until Load runs, so add, edit, delete and setupListViewValue depend on Load having run
        /// first.
        /// </summary>
        private System.Data.DataView _dv;
        /// <summary>
        /// The mail editor that receives the recipient lists. It is set through EntryTargetForm and
        /// cleared after every transfer in menuAddressInput_Click.
        /// </summary>
        private FormMailEdit    _targetForm;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem menuFile;
        private System.Windows.Forms.ToolStripMenuItem menuFileImport;
        private System.Windows.Forms.ToolStripMenuItem menuFileExport;
        private System.Windows.Forms.ToolStripSeparator menuFileLine1;
        private System.Windows.Forms.ToolStripMenuItem menuFileClose;
        private System.Windows.Forms.ToolStripMenuItem menuAddress;
        private System.Windows.Forms.ToolStripMenuItem menuAddressAdd;
        private System.Windows.Forms.ToolStripMenuItem menuAddressDelete;
        private System.Windows.Forms.ToolStripMenuItem menuAddressEdit;
        private System.Windows.Forms.ToolStripSeparator menuAddressLine1;
        private System.Windows.Forms.ToolStripMenuItem menuAddressTo;
        private System.Windows.Forms.ToolStripMenuItem menuAddressCc;
        private System.Windows.Forms.ToolStripMenuItem menuAddressBcc;
        private System.Windows.Forms.ToolStripSeparator menuAddressLine2;
        private System.Windows.Forms.ToolStripMenuItem menuAddressInput;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton toolStripButton1;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton toolStripButton2;
        private System.Windows.Forms.ToolStripButton toolStripButton3;
        private System.Windows.Forms.ToolStripButton toolStripButton4;
        private System.Windows.Forms.RadioButton radioTo;
        private System.Windows.Forms.Button buttonTo;
        private System.Windows.Forms.ListBox listBoxBcc;
        private System.Windows.Forms.ListBox listBoxCc;
        private System.Windows.Forms.ListBox listBoxTo;
        private System.Windows.Forms.ListView listViewAddress;
        private System.Windows.Forms.Button buttonCc;
        private System.Windows.Forms.Button buttonBcc;
        private System.Windows.Forms.RadioButton radioCc;
        private System.Windows.Forms.RadioButton radioBcc;
        private System.Windows.Forms.ToolStripLabel toolStripLabel1;
        private System.Windows.Forms.ToolStripComboBox toolStripComboBox1;

        /// <summary>
        /// $BI'J,$H9g@.(BA"$J>pJs<+?H$+$i(BA:$B$=$N>l$K%;%C%H2s(BB>
        /// </summary>
        public FormMailEdit EntryTargetForm
        {
            // This property is write-only. Nothing reads the value back except
            // menuAddressInput_Click.
            set { _targetForm = value; }
        }

        /// <summary>
        /// $BI'J,$H9g@.(BA"%"%I%l%9KDJ}$N%"%/%F%#%V$J%U%i%0$N%;%C%H2s(BB>
        /// </summary>
        public int FlagNumber
        {
            set
            {
                // Value 1 checks To, 2 checks Cc and 3 checks Bcc. Any other value falls back to
                // To. The checked radio button decides where a double-click in the list view
                // copies entries.
                switch (value) {
                    case 1 : radioTo.Checked = true; break;
                    case 2 : radioCc.Checked = true; break;
                    case 3 : radioBcc.Checked = true; break;
                    default: radioTo.Checked = true; break;
                }
            }
        }

        /// <summary>
        /// To$BMQ%"%I%l%9%j%9%HJQ?t$N(BGET(B:$BJ8;zNs?t$rJV$9(BB/SET(B:$BO"7l$G;XDj$9$k(BB>
        /// </summary>
        public string To
        {
            // Returns the list box items joined as "a, b" form text; getAddressesText builds it.
            get { return getAddressesText(listBoxTo); }
            set
            {
                // Replaces rather than appends. When ConvertToAddressArray returns null, the list
                // is left empty.
                listBoxTo.Items.Clear();
                addListBoxItemsFromAddressText(value, listBoxTo);
            }
        }
        /// <summary>
        /// Cc$BMQ%"%I%l%9%j%9%HJQ?t$N(BGET(B:$BJ8;zNs?t$rJV$9(BB/SET(B:$BO"7l$G;XDj$9$k(BB>
        /// </summary>
        public string Cc
        {
            get { return getAddressesText(listBoxCc); }
            set
            {
                listBoxCc.Items.Clear();
                addListBoxItemsFromAddressText(value, listBoxCc);
            }
        }
        /// <summary>
        /// Bcc$BMQ%"%I%l%9%j%9%HJQ?t$N(BGET(B:$BJ8;zNs?t$rJV$9(BB/SET(B:$BO"7l$G;XDj$9$k(BB>
        /// </summary>
        public string Bcc
        {
            get { return getAddressesText(listBoxBcc); }
            set
            {
                listBoxBcc.Items.Clear();
                addListBoxItemsFromAddressText(value, listBoxBcc);
            }
        }

        // $B%3%s%9%H%i%/%??t(B      ----------------------
        public FormAddressBook()
        {
            //
            // Windows $B%U%)!<%`%G%6%$%J%5%]!<%H$,I,MW$G$9!#(B
            //
            InitializeComponent();
        }

        // $B%]%C%W%"%C%W$G$N=hM}(B  ----------------------
        /// <summary>
        /// $B%"%I%l%9$r1T$d(B
        /// </summary>
        private void add()
        {
            // On OK, a new row gets a fresh Guid as adr_id plus the dialog's name and email. It is
            // added to the table, saved and shown. Cancel changes nothing.
            FormDlgAddressEdit form = new FormDlgAddressEdit();

            if (form.ShowDialog() == DialogResult.OK) {
                Guid guid = Guid.NewGuid();
                System.Data.DataRow newRow = _dv.Table.NewRow();
                newRow["adr_id"] = guid;
                newRow["adr_name"] = form.Fn;
                newRow["adr_email"] = form.Email;
                newRow.EndEdit();
                _dv.Table.Rows.Add(newRow);
                // Update runs after Rows.Add so the new row is written. The list view is then
                // rebuilt from _dv so the entry appears in its sorted position.
                _dbExData.Update();
                setupListViewValue();
            }
        }
        /// <summary>
        /// $B%"%I%l%9$r:o=|$9$k(B
        /// </summary>
        private void delete()
        {
            // Does nothing when no entry is selected. Button2 makes "No" the default answer.
            if (0 < listViewAddress.SelectedItems.Count) {
                string title = "Do you allow delete?    ";
                DialogResult result;
                result = MessageBox.Show(title
                                         , "Confirmation"
                                         , MessageBoxButtons.YesNo
                                         , MessageBoxIcon.Information
                                         , MessageBoxDefaultButton.Button2);
                if (result == DialogResult.Yes) {
                    for (int i = 0; i < listViewAddress.SelectedItems.Count; i++) {
                        // Column 0 holds adr_id as text in a zero-width column. The Guid is parsed
                        // from it and looked up with Rows.Find against the table's primary key.
                        Guid guid = new Guid(listViewAddress.SelectedItems[i].SubItems[0].Text);
                        System.Data.DataRow row = _dv.Table.Rows.Find(guid);
                        // Delete only marks the row; it is not removed until Update. The list view
                        // is not rebuilt inside the loop, so SelectedItems stays stable while
                        // iterating.
                        row.Delete();
                    }
                    // A single Update writes all the marked deletions, and then the list view is
                    // rebuilt.
                    _dbExData.Update();
                    setupListViewValue();
                }
            }
        }
        /// <summary>
        /// $B%"%I%l%9$rJT=8$9$k(B
        /// </summary>
        private void edit()
        {
            // Only the first selected entry is edited, even when several are selected.
            if (0 < listViewAddress.SelectedItems.Count) {
                Guid guid = new Guid(listViewAddress.SelectedItems[0].SubItems[0].Text);
                System.Data.DataRow row = _dv.Table.Rows.Find(guid);
                FormDlgAddressEdit form = new FormDlgAddressEdit();
                form.Fn = row["adr_name"].ToString();
                form.Email = row["adr_email"].ToString();
                if (form.ShowDialog() == DialogResult.OK) {
                    // BeginEdit and EndEdit apply the name and email changes to the row as one
                    // edit, before Update saves it.
                    row.BeginEdit();
                    row["adr_name"] = form.Fn;
                    row["adr_email"] = form.Email;
                    row.EndEdit();
                    _dbExData.Update();
                    setupListViewValue();
                }
            }
        }
        /// <summary>
        /// $B%(%G%#%7%g%s$K1~$8$?%3%s%H%m!<%k$N>uBV@_Dj(B
        /// </summary>
        private void setupControlStateForCurrentEdition()
        {
            // Any edition name other than exactly "Professional Edition" disables Import and
            // Export and makes the column headers non-clickable.
            if (AppValue.EditionName != "Professional Edition") {
                menuFileImport.Enabled = false;
                menuFileExport.Enabled = false;
                listViewAddress.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            }
        }
        /// <summary>
        /// ListView$B$KDI2C(B
        /// </summary>
        private void setupListViewValue()
        {
            // BeginUpdate and EndUpdate suppress redrawing during the rebuild. Clear drops the
            // current selection.
            listViewAddress.BeginUpdate();
            listViewAddress.Items.Clear();
            for (int i = 0; i < _dv.Count; i++)
            {
                // The subitem order id, name, email must match the columns added in Load, because
                // delete, edit and the copy code read SubItems by index.
                string[] subitem = new string[3];
                subitem[0] = _dv[i]["adr_id"].ToString();
                subitem[1] = _dv[i]["adr_name"].ToString();
                subitem[2] = _dv[i]["adr_email"].ToString();
                ListViewItem item = new ListViewItem(subitem);
                listViewAddress.Items.Add(item);
            }
            listViewAddress.EndUpdate();
        }
        /// <summary>
        /// $B%"%I%l%9JQ49%F%-%9%H$+$i%j%9%H%\%C%/%9$X$NDI2C(B
        /// </summary>
        private void addListBoxItemsFromAddressText(string addressesText, ListBox target)
        {
            string[] addresses;
            int      i;
            
            // ConvertToAddressArray may return null. In that case nothing is added.
            addresses = AwMessageProcessing.ConvertToAddressArray(addressesText);
            if (addresses != null) {
                for (i = 0; i < addresses.Length; i++) {
                    target.Items.Add(addresses[i]);
                }
            }
        }
        /// <summary>
        /// $B%j%9%H%S%e!<$+$i%j%9%H%\%C%/%9$X$NDI2C(B
        /// </summary>
        private void addListBoxItemsFromSelectedListViewItems(ListBox target)
        {
            for (int i = 0; i < listViewAddress.SelectedItems.Count; i++) {
                // Index 1 is the name and index 2 is the email, following setupListViewValue.
                string FName  = listViewAddress.SelectedItems[i].SubItems[1].Text;
                string Address= listViewAddress.SelectedItems[i].SubItems[2].Text;
                string Entry;
                
                if (0 != toolStripComboBox1.SelectedIndex) {
                    Entry = Address;
                } else {
                    // An empty name falls back to the bare address, even in the name format.
                    if (FName != "") {
                        FName   = "\"" + FName + "\"";
                        Address = "<" + Address + ">";
                        Entry   = FName + " " + Address;
                    } else {
                        Entry = Address;
                    }
                }

                // Duplicates are found by exact string match. The same address added once in each
                // format therefore appears twice.
                bool exist = false;
                foreach (string item in target.Items) {
                    if (item == Entry)
                        exist = true;
                }
                if (exist == false)
                    target.Items.Add(Entry);
            }
        }
        /// <summary>
        /// $B%j%9%H%\%C%/%9$+$i(BListBox$BA*Br9`L\$r:o=|(B
        /// </summary>
        private void deleteListBoxSelectedItems(ListBox target)
        {
            int selCount, selIndex, i;
            
            // SelectedItems[0] is removed selCount times, because each removal shifts the
            // remaining selection forward. Afterwards the item at the first removed index is
            // selected, or the last item if that index is now past the end. For example, with 5
            // items and indices 1 and 3 selected, 3 items remain and index 1 is selected. An
            // emptied list gets SelectedIndex -1, which clears the selection.
            selCount = target.SelectedItems.Count;
            if (0 < selCount) {
                selIndex = target.SelectedIndices[0];
                for (i = 0; i < selCount; i++) {
                    target.Items.Remove(target.SelectedItems[0]);
                }
                if (selIndex < target.Items.Count) {
                    target.SelectedIndex = selIndex;
                } else {
                    target.SelectedIndex = target.Items.Count-1;
                }
            }
        }

        //
        //$B%j%9%H%T%C%/ItJ,(B
        //
        /// <summary>
        /// $B$9$Y$F$N=i4|2==hM}(B
        /// </summary>
        private string getAddressesText(ListBox src)
        {
            // Each item is appended with ", ", and Trim then strips the trailing separator. For
            // example, items a and b give "a, b, ", which becomes "a, b". An empty list gives "".
            // Trim also strips commas and spaces at the outer ends of the first and last items.
            string addrTexts = "";
            int i;

            for (i = 0; i < src.Items.Count; i++)
            {
                addrTexts = addrTexts + src.Items[i].ToString() + ", ";
            }
            addrTexts = addrTexts.Trim(new char []{' ', ','});
            
            return addrTexts;
        }

        // $B%$%Y%s%H(B      ----------------------
        private void FormAddressBook_Load(object sender, EventArgs e)
        {
            // Publishes this form globally. FormClosing sets the reference back to null.
            AppCommon.AddressBookForm = this;

            AwIni       ini = new AwIni();

            //
            //$BA0=hM}(B
            //
            _dbExData = new AwDbExData(AppCommon.DataFileName, "adrtbl");
            AwFormSetting fs = new AwFormSetting();
            fs.RestoreLocation(this);
            fs.RestoreSize(this);

            //
            //$BF,9TItJ,(B
            //
            //DBFile.
            string sql = "SELECT * FROM adrtbl";
            _dbExData.Fill(sql);
            // $B%G%U%)%k%H;XDjCM(B
            _dbExData.View.Table.Columns["adr_name"].DefaultValue = "";
            _dbExData.View.Table.Columns["adr_email"].DefaultValue = "";
            
            _dv = _dbExData.View;
            // This sort fixes the list view order, and add and edit rely on it when they rebuild
            // the list.
            _dv.Sort = "adr_name, adr_email";

            //ListView$BItJ,(B
            listViewAddress.Columns.Add("ID", 0, HorizontalAlignment.Left);
            listViewAddress.Columns.Add("Name", 100, HorizontalAlignment.Left);
            listViewAddress.Columns.Add("Mail address", 100, HorizontalAlignment.Left);

            string colSize;
            // A missing or non-numeric setting is ignored by the empty catch. If the first width
            // fails to parse, the second width is not read either, and both keep their value of
            // 100.
            try
            {
                colSize = ini.GetValue(Application.ProductName, "AddressBookCol1",  "100");
                listViewAddress.Columns[1].Width = int.Parse(colSize);
                colSize = ini.GetValue(Application.ProductName, "AddressBookCol2",  "100");
                listViewAddress.Columns[2].Width = int.Parse(colSize);
            }
            catch {}
            setupListViewValue();

            //
            //toolStripComboBox1$BItJ,(B
            //
            string  entryStyle;
            // Default "0" selects the name format. A non-numeric or out-of-range index throws when
            // parsed or assigned, and the catch falls back to index 0.
            entryStyle = ini.GetValue(Application.ProductName, "AddressBookEntryStyle", "0");
            try
            {
                toolStripComboBox1.SelectedIndex = int.Parse(entryStyle);
            }
            catch
            {
                toolStripComboBox1.SelectedIndex = 0;
            }
            
            //
            //$B7hDj=hM}(B
            //
            setupControlStateForCurrentEdition();
        }
        /// <summary>
        /// Saves the two visible column widths and the entry format index that Load reads back,
        /// then unregisters the global reference.
        /// </summary>
        private void FormAddressBook_FormClosing(object sender, FormClosingEventArgs e)
        {
            AwIni       ini = new AwIni();

            //
            //$BA0=hM}(B
            //
            ini.WriteValue(Application.ProductName, "AddressBookCol1",  listViewAddress.Columns[1].Width.ToString());
            ini.WriteValue(Application.ProductName, "AddressBookCol2",  listViewAddress.Columns[2].Width.ToString());
            ini.WriteValue(Application.ProductName, "AddressBookEntryStyle",  toolStripComboBox1.SelectedIndex.ToString());
            AppCommon.AddressBookForm = null;
        }
        private void menuFileImport_Click(object sender, EventArgs e)
        {
        }

        private void menuFileExport_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Close raises FormClosing, so the settings are still saved.
        /// </summary>
        private void menuFileClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void menuAddressAdd_Click(object sender, EventArgs e)
        {
            add();
        }

        private void menuAddressDelete_Click(object sender, EventArgs e)
        {
            delete();
        }

        private void menuAddressEdit_Click(object sender, EventArgs e)
        {
            edit();
        }

        private void menuAddressTo_Click(object sender, EventArgs e)
        {
            addListBoxItemsFromSelectedListViewItems(listBoxTo);
        }

        private void menuAddressCc_Click(object sender, EventArgs e)
        {
            addListBoxItemsFromSelectedListViewItems(listBoxCc);
        }

        private void menuAddressBcc_Click(object sender, EventArgs e)
        {
            addListBoxItemsFromSelectedListViewItems(listBoxBcc);
        }

        private void menuAddressInput_Click(object sender, EventArgs e)
        {
            // With no target, a new FormMailEdit is shown and then filled. Otherwise the existing
            // editor is restored to normal, activated and has its To, Cc and Bcc overwritten.
            // Either way the target is cleared, so the next transfer opens a new editor unless
            // EntryTargetForm is set again.
            if (_targetForm == null) {
                _targetForm = new FormMailEdit();
                _targetForm.Show();
                _targetForm.To  = getAddressesText(listBoxTo );
                _targetForm.Cc  = getAddressesText(listBoxCc );
                _targetForm.Bcc = getAddressesText(listBoxBcc);
            } else {
                AwFormUtility.ActivateWithStateNormal(_targetForm);
                _targetForm.To  = getAddressesText(listBoxTo );
                _targetForm.Cc  = getAddressesText(listBoxCc );
                _targetForm.Bcc = getAddressesText(listBoxBcc);
            }
            _targetForm=null;
        }

        private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Dispatches by position in toolStrip1.Items: 0 transfers to mail, 1 is the separator,
            // 2 adds, 3 deletes and 4 edits. The combo box and label, at 5 and 6, do nothing.
            // Reordering the items in InitializeComponent changes this mapping.
            toolStrip1.Update();
            switch (toolStrip1.Items.IndexOf(e.ClickedItem)) {
                case 0 : //$B%"%I%l%9$r%a!<%kF~NO(B
                    menuAddressInput_Click(null, null);
                    break;
                case 1 : //--------------------------------------------------------
                    break;
                case 2 : //$B%"%I%l%9$rA^F~(B
                    menuAddressAdd_Click(null, null);
                    break;
                case 3 : //$B%"%I%l%9$r:o=|(B
                    menuAddressDelete_Click(null, null);
                    break;
                case 4 : //$B%"%I%l%9$rJT=8(B
                    menuAddressEdit_Click(null, null);
                    break;
            }
        }

        private void listViewAddress_DoubleClick(object sender, EventArgs e)
        {
            // Copies the selected entries into the list whose radio button is checked. Bcc is the
            // fallback when neither To nor Cc is checked.
            if (radioTo.Checked) {
                buttonTo_Click(null, null);
            } else if (radioCc.Checked) {
                buttonCc_Click(null, null);
            } else {
                buttonBcc_Click(null, null);
            }
        }

        private void listViewAddress_KeyDown(object sender, KeyEventArgs e)
        {
            // Routes through toolbar item 3, so Delete in the list view goes to delete() with its
            // confirmation.
            if (e.KeyCode == Keys.Delete) {
                //$B%"%I%l%9$r:o=|(B
                toolStrip1_ItemClicked(null, new ToolStripItemClickedEventArgs(toolStrip1.Items[3]));
            }
        }

        private void listViewAddress_ColumnClick(object sender, ColumnClickEventArgs e)
        {
        }

        private void buttonTo_Click(object sender, EventArgs e)
        {
            addListBoxItemsFromSelectedListViewItems(listBoxTo);
        }

        private void buttonCc_Click(object sender, EventArgs e)
        {
            addListBoxItemsFromSelectedListViewItems(listBoxCc);
        }

        private void buttonBcc_Click(object sender, EventArgs e)
        {
            addListBoxItemsFromSelectedListViewItems(listBoxBcc);
        }

        private void listBoxTo_KeyDown(object sender, KeyEventArgs e)
        {
            // Removes the selected recipients and keeps a nearby item selected, through
            // deleteListBoxSelectedItems.
            if (e.KeyCode == Keys.Delete) {
                deleteListBoxSelectedItems(listBoxTo);
            }
        }

        private void listBoxCc_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete) {
                deleteListBoxSelectedItems(listBoxCc);
            }
        }

        private void listBoxBcc_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete) {
                deleteListBoxSelectedItems(listBoxBcc);
            }
        }

        private void listBoxTo_Leave(object sender, EventArgs e)
        {
            // Clears the selection when focus leaves, so a later Delete key press in another list
            // cannot act on a stale selection here.
            listBoxTo.SelectedItem = null;
        }

        private void listBoxCc_Leave(object sender, EventArgs e)
        {
            listBoxCc.SelectedItem = null;
        }

        private void listBoxBcc_Leave(object sender, EventArgs e)
        {
            listBoxBcc.SelectedItem = null;
        }

        /// <summary>
        /// $B;HMQES$NK>$r%/%j%"$7$FT"$\$5$l$F$$$k%j%=!<%9$r2rJ|$7$F$/$@$5$$!#(B
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Disposes designer components only when called from Dispose(), not from the
            // finalizer.
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region $B%W%m%0%i%`$G@8@.$5$l$?%3!<%I(B
        /// <summary>
        /// $B%G%6%$%J%5%]!<%H$K?eB?$9$k$?$a$KI,MW$J%a%=%C%I$G$9!#(B
        /// $B$3$N%a%=%C%I$NFbMF$r%3!<%I%(%G%#%?$GJQ99$7$J$$$G2<$5$$!#(B
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormAddressBook));
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.menuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.menuFileImport = new System.Windows.Forms.ToolStripMenuItem();
            this.menuFileExport = new System.Windows.Forms.ToolStripMenuItem();
            this.menuFileLine1 = new System.Windows.Forms.ToolStripSeparator();
            this.menuFileClose = new System.Windows.Forms.ToolStripMenuItem();
            this.menuAddress = new System.Windows.Forms.ToolStripMenuItem();
            this.menuAddressAdd = new System.Windows.Forms.ToolStripMenuItem();
            this.menuAddressDelete = new System.Windows.Forms.ToolStripMenuItem();
            this.menuAddressEdit = new System.Windows.Forms.ToolStripMenuItem();
            this.menuAddressLine1 = new System.Windows.Forms.ToolStripSeparator();
            this.menuAddressTo = new System.Windows.Forms.ToolStripMenuItem();
            this.menuAddressCc = new System.Windows.Forms.ToolStripMenuItem();
            this.menuAddressBcc = new System.Windows.Forms.ToolStripMenuItem();
            this.menuAddressLine2 = new System.Windows.Forms.ToolStripSeparator();
            this.menuAddressInput = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButton2 = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton3 = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton4 = new System.Windows.Forms.ToolStripButton();
            this.toolStripComboBox1 = new System.Windows.Forms.ToolStripComboBox();
            this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
            this.radioTo = new System.Windows.Forms.RadioButton();
            this.buttonTo = new System.Windows.Forms.Button();
            this.listBoxBcc = new System.Windows.Forms.ListBox();
            this.listBoxCc = new System.Windows.Forms.ListBox();
            this.listBoxTo = new System.Windows.Forms.ListBox();
            this.listViewAddress = new System.Windows.Forms.ListView();
            this.buttonCc = new System.Windows.Forms.Button();
            this.buttonBcc = new System.Windows.Forms.Button();
            this.radioCc = new System.Windows.Forms.RadioButton();
            this.radioBcc = new System.Windows.Forms.RadioButton();
            this.menuStrip1.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuFile,
            this.menuAddress});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(720, 24);
            this.menuStrip1.TabIndex = 0;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // menuFile
            // 
            this.menuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuFileImport,
            this.menuFileExport,
            this.menuFileLine1,
            this.menuFileClose});
            this.menuFile.Name = "menuFile";
            this.menuFile.Size = new System.Drawing.Size(211, 20);
            this.menuFile.Text = "&File";
            // 
            // menuFileImport
            // 
            this.menuFileImport.Name = "menuFileImport";
            this.menuFileImport.Size = new System.Drawing.Size(298, 22);
            this.menuFileImport.Text = "&Import";
            this.menuFileImport.Click += new System.EventHandler(this.menuFileImport_Click);
            // 
            // menuFileExport
            // 
            this.menuFileExport.Name = "menuFileExport";
            this.menuFileExport.Size = new System.Drawing.Size(298, 22);
            this.menuFileExport.Text = "&Export";
            this.menuFileExport.Click += new System.EventHandler(this.menuFileExport_Click);
            // 
            // menuFileLine1
            // 
            this.menuFileLine1.Name = "menuFileLine1";
            this.menuFileLine1.Size = new System.Drawing.Size(295, 6);
            // 
            // menuFileClose
            // 
            this.menuFileClose.Name = "menuFileClose";
            this.menuFileClose.Size = new System.Drawing.Size(298, 22);
            this.menuFileClose.Text = "&Close";
            this.menuFileClose.Click += new System.EventHandler(this.menuFileClose_Click);
            // 
            // menuAddress
            // 
            this.menuAddress.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuAddressAdd,
            this.menuAddressDelete,
            this.menuAddressEdit,
            this.menuAddressLine1,
            this.menuAddressTo,
            this.menuAddressCc,
            this.menuAddressBcc,
            this.menuAddressLine2,
            this.menuAddressInput});
            this.menuAddress.Name = "menuAddress";
            this.menuAddress.Size = new System.Drawing.Size(237, 20);
            this.menuAddress.Text = "&Address";
            // 
            // menuAddressAdd
            // 
            this.menuAddressAdd.Name = "menuAddressAdd";
            this.menuAddressAdd.Size = new System.Drawing.Size(386, 22);
            this.menuAddressAdd.Text = "&Add";
            this.menuAddressAdd.Click += new System.EventHandler(this.menuAddressAdd_Click);
            // 
            // menuAddressDelete
            // 
            this.menuAddressDelete.Name = "menuAddressDelete";
            this.menuAddressDelete.Size = new System.Drawing.Size(386, 22);
            this.menuAddressDelete.Text = "&Delete";
            this.menuAddressDelete.Click += new System.EventHandler(this.menuAddressDelete_Click);
            // 
            // menuAddressEdit
            // 
            this.menuAddressEdit.Name = "menuAddressEdit";
            this.menuAddressEdit.Size = new System.Drawing.Size(386, 22);
            this.menuAddressEdit.Text = "&Edit";
            this.menuAddressEdit.Click += new System.EventHandler(this.menuAddressEdit_Click);
            // 
            // menuAddressLine1
            // 
            this.menuAddressLine1.Name = "menuAddressLine1";
            this.menuAddressLine1.Size = new System.Drawing.Size(383, 6);
            // 
            // menuAddressTo
            // 
            this.menuAddressTo.Name = "menuAddressTo";
            this.menuAddressTo.Size = new System.Drawing.Size(386, 22);
            this.menuAddressTo.Text = "Copy to &To Section";
            this.menuAddressTo.Click += new System.EventHandler(this.menuAddressTo_Click);
            // 
            // menuAddressCc
            // 
            this.menuAddressCc.Name = "menuAddressCc";
            this.menuAddressCc.Size = new System.Drawing.Size(386, 22);
            this.menuAddressCc.Text = "Copy to &Cc Section";
            this.menuAddressCc.Click += new System.EventHandler(this.menuAddressCc_Click);
            // 
            // menuAddressBcc
            // 
            this.menuAddressBcc.Name = "menuAddressBcc";
            this.menuAddressBcc.Size = new System.Drawing.Size(386, 22);
            this.menuAddressBcc.Text = "Copy to &Bcc Section";
            this.menuAddressBcc.Click += new System.EventHandler(this.menuAddressBcc_Click);
            // 
            // menuAddressLine2
            // 
            this.menuAddressLine2.Name = "menuAddressLine2";
            this.menuAddressLine2.Size = new System.Drawing.Size(383, 6);
            // 
            // menuAddressInput
            // 
            this.menuAddressInput.Name = "menuAddressInput";
            this.menuAddressInput.Size = new System.Drawing.Size(386, 22);
            this.menuAddressInput.Text = "&Input to Mail";
            this.menuAddressInput.Click += new System.EventHandler(this.menuAddressInput_Click);
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton1,
            this.toolStripSeparator1,
            this.toolStripButton2,
            this.toolStripButton3,
            this.toolStripButton4,
            this.toolStripComboBox1,
            this.toolStripLabel1});
            this.toolStrip1.Location = new System.Drawing.Point(0, 24);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(720, 25);
            this.toolStrip1.TabIndex = 1;
            this.toolStrip1.Text = "toolStrip1";
            this.toolStrip1.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.toolStrip1_ItemClicked);
            // 
            // toolStripButton1
            // 
            this.toolStripButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton1.Image")));
            this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton1.Name = "toolStripButton1";
            this.toolStripButton1.Size = new System.Drawing.Size(252, 22);
            this.toolStripButton1.Text = "Input to Mail";
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButton2
            // 
            this.toolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton2.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton2.Image")));
            this.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton2.Name = "toolStripButton2";
            this.toolStripButton2.Size = new System.Drawing.Size(23, 22);
            this.toolStripButton2.Text = "Add";
            // 
            // toolStripButton3
            // 
            this.toolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton3.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton3.Image")));
            this.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton3.Name = "toolStripButton3";
            this.toolStripButton3.Size = new System.Drawing.Size(23, 22);
            this.toolStripButton3.Text = "Delete";
            // 
            // toolStripButton4
            // 
            this.toolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton4.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton4.Image")));
            this.toolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton4.Name = "toolStripButton4";
            this.toolStripButton4.Size = new System.Drawing.Size(23, 22);
            this.toolStripButton4.Text = "Edit";
            // 
            // toolStripComboBox1
            // 
            this.toolStripComboBox1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.toolStripComboBox1.DropDownWidth = 180;
            this.toolStripComboBox1.Items.AddRange(new object[] {
            "Name <user@host.domain>",
            "user@host.domain"});
            this.toolStripComboBox1.Name = "toolStripComboBox1";
            this.toolStripComboBox1.Size = new System.Drawing.Size(180, 25);
            // 
            // toolStripLabel1
            // 
            this.toolStripLabel1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripLabel1.Name = "toolStripLabel1";
            this.toolStripLabel1.Size = new System.Drawing.Size(175, 22);
            this.toolStripLabel1.Text = "Format ";
            // 
            // radioTo
            // 
            this.radioTo.Checked = true;
            this.radioTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioTo.Location = new System.Drawing.Point(323, 118);
            this.radioTo.Name = "radioTo";
            this.radioTo.Size = new System.Drawing.Size(12, 23);
            this.radioTo.TabIndex = 3;
            this.radioTo.TabStop = true;
            // 
            // buttonTo
            // 
            this.buttonTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonTo.Location = new System.Drawing.Point(340, 118);
            this.buttonTo.Name = "buttonTo";
            this.buttonTo.Size = new System.Drawing.Size(55, 23);
            this.buttonTo.TabIndex = 4;
            this.buttonTo.Text = "To >";
            this.buttonTo.Click += new System.EventHandler(this.buttonTo_Click);
            // 
            // listBoxBcc
            // 
            this.listBoxBcc.ItemHeight = 12;
            this.listBoxBcc.Location = new System.Drawing.Point(405, 365);
            this.listBoxBcc.Name = "listBoxBcc";
            this.listBoxBcc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.listBoxBcc.Size = new System.Drawing.Size(310, 148);
            this.listBoxBcc.TabIndex = 11;
            this.listBoxBcc.Leave += new System.EventHandler(this.listBoxBcc_Leave);
            this.listBoxBcc.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listBoxBcc_KeyDown);
            // 
            // listBoxCc
            // 
            this.listBoxCc.ItemHeight = 12;
            this.listBoxCc.Location = new System.Drawing.Point(405, 210);
            this.listBoxCc.Name = "listBoxCc";
            this.listBoxCc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.listBoxCc.Size = new System.Drawing.Size(310, 148);
            this.listBoxCc.TabIndex = 10;
            this.listBoxCc.Leave += new System.EventHandler(this.listBoxCc_Leave);
            this.listBoxCc.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listBoxCc_KeyDown);
            // 
            // listBoxTo
            // 
            this.listBoxTo.ItemHeight = 12;
            this.listBoxTo.Location = new System.Drawing.Point(405, 55);
            this.listBoxTo.Name = "listBoxTo";
            this.listBoxTo.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.listBoxTo.Size = new System.Drawing.Size(310, 148);
            this.listBoxTo.TabIndex = 9;
            this.listBoxTo.Leave += new System.EventHandler(this.listBoxTo_Leave);
            this.listBoxTo.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listBoxTo_KeyDown);
            // 
            // listViewAddress
            // 
            this.listViewAddress.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.listViewAddress.FullRowSelect = true;
            this.listViewAddress.HideSelection = false;
            this.listViewAddress.Location = new System.Drawing.Point(5, 55);
            this.listViewAddress.Name = "listViewAddress";
            this.listViewAddress.Size = new System.Drawing.Size(310, 458);
            this.listViewAddress.TabIndex = 2;
            this.listViewAddress.UseCompatibleStateImageBehavior = false;
            this.listViewAddress.View = System.Windows.Forms.View.Details;
            this.listViewAddress.DoubleClick += new System.EventHandler(this.listViewAddress_DoubleClick);
            this.listViewAddress.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listViewAddress_ColumnClick);
            this.listViewAddress.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewAddress_KeyDown);
            // 
            // buttonCc
            // 
            this.buttonCc.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonCc.Location = new System.Drawing.Point(340, 273);
            this.buttonCc.Name = "buttonCc";
            this.buttonCc.Size = new System.Drawing.Size(55, 23);
            this.buttonCc.TabIndex = 6;
            this.buttonCc.Text = "Cc >";
            this.buttonCc.Click += new System.EventHandler(this.buttonCc_Click);
            // 
            // buttonBcc
            // 
            this.buttonBcc.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonBcc.Location = new System.Drawing.Point(340, 428);
            this.buttonBcc.Name = "buttonBcc";
            this.buttonBcc.Size = new System.Drawing.Size(55, 23);
            this.buttonBcc.TabIndex = 8;
            this.buttonBcc.Text = "Bcc >";
            this.buttonBcc.Click += new System.EventHandler(this.buttonBcc_Click);
            // 
            // radioCc
            // 
            this.radioCc.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioCc.Location = new System.Drawing.Point(323, 273);
            this.radioCc.Name = "radioCc";
            this.radioCc.Size = new System.Drawing.Size(12, 23);
            this.radioCc.TabIndex = 5;
            // 
            // radioBcc
            // 
            this.radioBcc.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioBcc.Location = new System.Drawing.Point(323, 428);
            this.radioBcc.Name = "radioBcc";
            this.radioBcc.Size = new System.Drawing.Size(12, 23);
            this.radioBcc.TabIndex = 7;
            // 
            // FormAddressBook
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(720, 518);
            this.Controls.Add(this.radioTo);
            this.Controls.Add(this.buttonTo);
            this.Controls.Add(this.listBoxBcc);
            this.Controls.Add(this.listBoxCc);
            this.Controls.Add(this.listBoxTo);
            this.Controls.Add(this.listViewAddress);
            this.Controls.Add(this.buttonCc);
            this.Controls.Add(this.buttonBcc);
            this.Controls.Add(this.radioCc);
            this.Controls.Add(this.radioBcc);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.menuStrip1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.MaximizeBox = false;
            this.Name = "FormAddressBook";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Address Book";
            this.Load += new System.EventHandler(this.FormAddressBook_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormAddressBook_FormClosing);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
