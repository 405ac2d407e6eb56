/*
 * Keeps an address book table ("adrtbl" in the application's data file) in a DataView sorted by
 * name and then e-mail, and shows its rows in a ListView. The user can add, edit, delete, import
 * (vCard) and export (vCard) entries there. Each change to the table is followed by
 * `_dbExData.Update()` and a full rebuild of the ListView from the view. Selected entries can be
 * copied into three recipient lists (To, Cc, Bcc), which are joined into comma-separated strings
 * and passed to a mail edit form. `FormAddressBook_Load` creates `_dbExData` and `_dv`, so every
 * data handler depends on it having run. Column widths and the entry style are read from the INI
 * file on load and written back on closing.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.IO;
using Telsano.Data;
using Telsano.Setting;
using Telsano.IO;
using Telsano.Mail;
using Telsano.ComponentExtension;
using Telsano.Utility;

namespace MailMgr
{
	/// <summary>
	/// Form of the address book.
	/// </summary>
	public class FormAddressBook : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolBarButton toolBarButton1;
		private System.Windows.Forms.ToolBarButton toolBarButton2;
		private System.Windows.Forms.ToolBarButton toolBarButton3;
		private System.Windows.Forms.ToolBarButton toolBarButton4;
		private System.Windows.Forms.ImageList imageListToolBar;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ToolBarButton toolBarButton5;
		private System.Windows.Forms.ListView listViewAddress;
		private System.Windows.Forms.ListBox listBoxTo;
		private System.Windows.Forms.ListBox listBoxCc;
		private System.Windows.Forms.ListBox listBoxBcc;
		private System.Windows.Forms.Button buttonTo;
		private System.Windows.Forms.Button buttonCc;
		private System.Windows.Forms.Button buttonBcc;
		private System.Windows.Forms.RadioButton radioStyle1;
		private System.Windows.Forms.RadioButton radioStyle2;
		private System.Windows.Forms.RadioButton radioTo;
		private System.Windows.Forms.RadioButton radioCc;
		private System.Windows.Forms.RadioButton radioBcc;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuFile;
		private System.Windows.Forms.MenuItem menuFileImport;
		private System.Windows.Forms.MenuItem menuFileExport;
		private System.Windows.Forms.MenuItem menuFileLine1;
		private System.Windows.Forms.MenuItem menuFileClose;
		private System.Windows.Forms.MenuItem menuAddress;
		private System.Windows.Forms.MenuItem menuAddressInput;
		private System.Windows.Forms.MenuItem menuAddressAdd;
		private System.Windows.Forms.MenuItem menuAddressEdit;
		private System.Windows.Forms.MenuItem menuAddressLine1;
		private System.Windows.Forms.MenuItem menuAddressTo;
		private System.Windows.Forms.MenuItem menuAddressCc;
		private System.Windows.Forms.MenuItem menuAddressBcc;
		private System.Windows.Forms.MenuItem menuAddressLine2;
		private System.Windows.Forms.MenuItem menuAddressDelete;
		/// <summary>
		/// Data wrapper created in Load; every add, edit, delete and import commits through its
		/// Update.
		/// </summary>
		private AwDbExData	_dbExData;
		/// <summary>
		/// View over the loaded table, sorted by adr_name then adr_email; rows reach the ListView
		/// in this order on each rebuild.
		/// </summary>
		private DataView	_dv;
		private AwListViewSort _listViewAddressSort;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Label labelStyle;
		/// <summary>
		/// Mail form that receives the recipient strings. menuAddressInput_Click sets it back to
		/// null after each transfer, so a form set through EntryTargetForm is used only once.
		/// </summary>
		private FormMailEdit _targetForm = null;

		/// <summary>
		/// Initialization.
		/// </summary>
		public FormAddressBook()
		{
			InitializeComponent();
		}

		/// <summary>
		/// A target Form is set up where an entry person is passed.
		/// </summary>
		public FormMailEdit EntryTargetForm 
		{
			set 
			{
				_targetForm = value;
			}
		}

		/// <summary>
		/// The flag value about copy is set up.
		/// </summary>
		public int FlagNumber
		{
			// Maps 1 to the To radio, 2 to Cc and 3 to Bcc, and any other value to To. The checked
			// radio decides which list a double-click in the ListView copies into.
			set
			{
				switch (value)
				{
					case 1:
						radioTo.Checked = true;
						break;
					case 2:
						radioCc.Checked = true;
						break;
					case 3:
						radioBcc.Checked = true;
						break;
					default:
						radioTo.Checked = true;
						break;					
				}
			}
		}

		/// <summary>
		/// A string for the To section is set up and acquired.
		/// </summary>
		public string To 
		{
			get{
				// Joins the list items with ", " through getAddressesText.
				return getAddressesText(listBoxTo);
			}
			set{
				// The list is cleared first, so assigning replaces the To list instead of
				// appending to it; Cc and Bcc work the same way.
				listBoxTo.Items.Clear();
				addListBoxItemsFromAddressText(value, listBoxTo);
			}
		}

		/// <summary>
		/// A string for the Cc section is set up and acquired.
		/// </summary>
		public string Cc 
		{
			get{
				return getAddressesText(listBoxCc);
			}
			set{
				listBoxCc.Items.Clear();
				addListBoxItemsFromAddressText(value, listBoxCc);
			}
		}

		/// <summary>
		/// A string for the Bcc section is set up and acquired.
		/// </summary>
		public string Bcc 
		{
			get{
				return getAddressesText(listBoxBcc);
			}
			set
			{
				listBoxBcc.Items.Clear();
				addListBoxItemsFromAddressText(value, listBoxBcc);
			}
		}

		/// <summary>
		/// It imports mail addresses.
		/// </summary>
		private void import()
		{
			//-------------------------------------------//
			// File Open Dialog                          //
			//-------------------------------------------//
			string[] fileNames = AwFileDialog.GetOpenFileNames(
														"Import",
														"", 
														"vCard files (*.vcf)|*.vcf");
			//--------------------------------------------//
			// Confirm whether a file was selected.       //
			//--------------------------------------------//
			if (fileNames != null)
			{
				// A null result means the dialog was cancelled, so the wait cursor is set only
				// when there is work to do.
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			}
			else
			{
				return;
			}
			//-----------------------------------------------//
			// To import the file, being selected.           //
			//-----------------------------------------------//
			for (int i = 0; i < fileNames.Length; i++)
			{
				// Key for the first card in the file; a new GUID is drawn after each END line so
				// every card gets its own key.
				System.Guid guid		= System.Guid.NewGuid();
				string adrname = "";
				string adremail = "";
				StreamReader sr = new StreamReader(fileNames[i], System.Text.Encoding.Default);
				string strReadline;
				DataRow r;
				// Peek returns -1 at end of stream, so the loop reads every line to the end of the
				// file.
				while (0 <= sr.Peek())
				{
					strReadline = sr.ReadLine();
					if (strReadline.ToUpper().StartsWith("FN"))
					{			
						adrname = strReadline.Split(':')[1];
					} 
					else if (strReadline.ToUpper().StartsWith("EMAIL"))
					{
						adremail = strReadline.Split(':')[1];	
					} 
					else if (strReadline.ToUpper().StartsWith("END"))
					{
						// END closes one card: a row is built from the collected values, then the
						// key and fields are reset so the next card starts empty.
						r = _dv.Table.NewRow();
						r.BeginEdit();
						r["adr_id"]				= guid;
						r["adr_name"]			= adrname;
						r["adr_email"]			= adremail;
						r.EndEdit();
						_dv.Table.Rows.Add(r);
						guid = System.Guid.NewGuid();
						adrname = "";
						adremail = "";
					}
				}
				sr.Close();
				sr = null;
				GC.Collect();
				GC.WaitForPendingFinalizers();
				// Values left after the last END, or in a file with no END line, still become one
				// row. A file whose last line is END adds nothing here because the fields were
				// already reset.
				if (adrname != "" || adremail != "")
				{
					r = _dv.Table.NewRow();
					//------------------------------------------//
					// Add a row of data.                       //
					//------------------------------------------//
					r.BeginEdit();
					r["adr_id"]				= guid;
					r["adr_name"]			= adrname;
					r["adr_email"]			= adremail;
					r.EndEdit();
					_dv.Table.Rows.Add(r);
				}
				// Rows are committed and the list is rebuilt after each file, so one file's rows
				// are saved before the next file is read.
				_dbExData.Update();
				setupListViewValue();
			}
			//------------------------------------------//
			// Confirmation message                     //
			//                                          //
			// Completed the import.                    //
			//------------------------------------------//
			string completeMessage = "Completed the import.    ";
			MessageBox.Show(	completeMessage,
				"Confirmation",
				MessageBoxButtons.OK,
				MessageBoxIcon.Information);
			// The default cursor is restored only after the user dismisses the completion message.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// It exports mail addresses.
		/// </summary>
		private void export()
		{
			//-------------------------------------------//
			// Confirmation message                      //
			//                                           //
			// Selected addresses are exported.          //
			// [ OK ]   [Cancel ]                        //
			//-------------------------------------------//
			if (listViewAddress.SelectedIndices.Count == 0)
			{
				// With nothing selected, a notice is shown and the method returns; the OK/Cancel
				// result of this box is not used.
				string messageSelected = "There are not selected addresses.    ";
				MessageBox.Show(messageSelected, 
					"Confirmation", 
					MessageBoxButtons.OKCancel, 
					MessageBoxIcon.Information);
				return;
			}
			string message = "Selected addresses are exported.    ";
			// Cancel stops the export here, before the folder dialog opens.
			DialogResult dr = MessageBox.Show(	message, 
												"Confirmation", 
												MessageBoxButtons.OKCancel, 
												MessageBoxIcon.Information);
			if (dr == DialogResult.Cancel) 
			{
				return;
			}
			//-------------------------------------------//
			// Folder Choosing Dialog                    //
			//-------------------------------------------//
			AwFolderDialog ad = new AwFolderDialog();
			string path = ad.GetDirectory(
				"Select", 
				"Please select a destination folder.", 
				"");
			//--------------------------------------------//
			// Confirm whether a directory was selected.  //
			// When the Cancel button is pushed, Return.  //
			//--------------------------------------------//
			if (path == "") 
			{ 
				// An empty path from the folder dialog is treated as a cancel.
				return;	
			}
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			for (int i = 0; i < listViewAddress.SelectedItems.Count; i++) 
			{
				// Sub-item 0 is the hidden ID column, which holds adr_id as GUID text; the GUID is
				// used to fetch the row by key.
				System.Guid adrId = new System.Guid(listViewAddress.SelectedItems[i].SubItems[0].Text);
				DataRow r = _dbExData.GetDataRow(new object[] { adrId });
				//--------------------------------------------//
				// Change into vCard format.                  //
				//--------------------------------------------//
				string name = r["adr_name"].ToString();
				string email = r["adr_email"].ToString();
				//--------------------------------------------//
				// Get allowed name.                          //
				//--------------------------------------------//
				string bufAllowedFileName;
				// The file name comes from the entry's name. For name "Jane" and folder "C:\out",
				// the path passed on is "C:\out\Jane.vcf", and ConvertToUniquePath decides the
				// final path.
				bufAllowedFileName = AwFileProcessing.ConvertToAllowedFileName(name);
				//--------------------------------------------//
				// Combine path and allowed filename.         //
				//--------------------------------------------//
				string bufPath;
				bufPath = AwFileProcessing.ConvertToUniquePath(path + "\\" + bufAllowedFileName + ".vcf");
				//--------------------------------------------//
				// Write persons to file                      //
				//--------------------------------------------//
				System.IO.StreamWriter sw = new System.IO.StreamWriter(bufPath, false, System.Text.Encoding.Default);
				sw.WriteLine("BEGIN:VCARD");
				sw.WriteLine("VERSION:3.0");
				sw.WriteLine("FN:" + name);
				sw.WriteLine("N:" + name + ";");
				sw.WriteLine("EMAIL;TYPE=INTERNET,PREF:" + email);
				sw.WriteLine("END:VCARD");
				sw.Close();
				sw = null;
				GC.Collect();
				GC.WaitForPendingFinalizers();
			}
			GC.Collect();
			GC.WaitForPendingFinalizers();
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
			//-------------------------------------------//
			// Confirmation message                      //
			//                                           //
			// Completed the export.                     //
			//-------------------------------------------//
			string completeMessage = "Completed the export.    ";
			MessageBox.Show(	completeMessage,
								"Confirmation",
								MessageBoxButtons.OK,
								MessageBoxIcon.Information);
		}

		/// <summary>
		/// It adds the address.
		/// </summary>
		private void add()
		{
			FormDlgAddressEdit fdAdrEdt = new FormDlgAddressEdit();
			if (fdAdrEdt.ShowDialog() == DialogResult.OK)
			{
				// A new GUID becomes adr_id, the key that edit, delete and export later use to
				// find this row.
				System.Guid guid = System.Guid.NewGuid();
				DataRow r = _dv.Table.NewRow();
				r["adr_id"]		= guid;
				r["adr_name"]	= fdAdrEdt.Fn;
				r["adr_email"]	= fdAdrEdt.Email;
				r.EndEdit();
				_dv.Table.Rows.Add(r);
				// Commit the new row, then rebuild so it appears in its sorted place.
				_dbExData.Update();
				setupListViewValue();
			}
		}

		/// <summary>
		/// It deletes the address.
		/// </summary>
		private void delete()
		{
			if (0 < listViewAddress.SelectedItems.Count)
			{
				//-------------------------------------------//
				// Confirmation message                      //
				//                                           //
				// You delete the selected addresses.        //
				// [ Yes ]   [ No ]                          //
				//-------------------------------------------//
				string messageSelect = "Do you allow delete?    ";
				// Button2 makes No the default, so pressing Enter does not delete anything.
				if (MessageBox.Show(	messageSelect, 
										"Confirmation", 
										MessageBoxButtons.YesNo, 
										MessageBoxIcon.Information,
										MessageBoxDefaultButton.Button2) == DialogResult.Yes)
				{
					for (int i = 0; i < listViewAddress.SelectedItems.Count; i++)
					{
						// Rows.Find looks up the GUID through the table's primary key.
						System.Guid adrId = new System.Guid(listViewAddress.SelectedItems[i].SubItems[0].Text);
						DataRow r = _dv.Table.Rows.Find(adrId);
						// Delete only marks the row, and the ListView is rebuilt after the loop.
						// The selected items therefore stay stable while being iterated, and
						// Update then sends the deletions.
						r.Delete();
					}
					_dbExData.Update();
					setupListViewValue();
				}
			}
		}
		private void edit()
		{
			if (0 < listViewAddress.SelectedItems.Count)
			{
				// Only the first selected entry is edited when several are selected.
				System.Guid adrId = new System.Guid(listViewAddress.SelectedItems[0].SubItems[0].Text);
				DataRow r = _dv.Table.Rows.Find(adrId);
				FormDlgAddressEdit fdAdrEdt = new FormDlgAddressEdit();
				fdAdrEdt.Fn = r["adr_name"].ToString();
				fdAdrEdt.Email = r["adr_email"].ToString();
				if (fdAdrEdt.ShowDialog() == DialogResult.OK)
				{
					r.BeginEdit();
					r["adr_name"] = fdAdrEdt.Fn;
					r["adr_email"] = fdAdrEdt.Email;
					r.EndEdit();
					_dbExData.Update();
					setupListViewValue();
				}
			}
		}

		private void setupControlStateForCurrentEdition()
		{
			// Unless the edition name is exactly "Professional Edition", import and export are
			// disabled and column headers stop raising ColumnClick, which turns off sorting.
			if (AppValue.EditionName != "Professional Edition") 
			{
				this.menuFileImport.Enabled = false;				
				this.menuFileExport.Enabled = false;				
				this.listViewAddress.HeaderStyle= ColumnHeaderStyle.Nonclickable;
			}
		}

		/// <summary>
		/// It displays the data in ListView.
		/// </summary>
		private void setupListViewValue()
		{
			// BeginUpdate and EndUpdate suppress repainting while the list is cleared and
			// refilled. The rebuild also drops the current selection and any column sort.
			listViewAddress.BeginUpdate();
			listViewAddress.Items.Clear();
			for (int i = 0; i < _dv.Count; i++)
			{
				// The three strings fill the ID, Name and Mail address columns created in Load, in
				// that order.
				string[] bufStringArray = new string[3];
				bufStringArray[0] = _dv[i]["adr_id"].ToString();
				bufStringArray[1] = _dv[i]["adr_name"].ToString();
				bufStringArray[2] = _dv[i]["adr_email"].ToString();
				ListViewItem lvi = new ListViewItem(bufStringArray);
				listViewAddress.Items.Add(lvi);
			}
			listViewAddress.EndUpdate();
		}

		/// <summary>
		/// To set up ListView item to ListBox from a character string.
		/// </summary>
		/// <param name="addressesText">Character string [Name1 &lt;aa@aaa.example&gt;, Name2 &lt;bb@bbb.example&gt;]</param>
		/// <param name="target">A target ListBox.</param>
		private void addListBoxItemsFromAddressText(string addressesText, ListBox target)
		{
			// A null result from the converter is treated as no addresses, leaving the list empty.
			string[] itemArray = AwMessageProcessing.ConvertToAddressArray(addressesText);
			if (itemArray !=null) 
			{
				for (int i = 0; i < itemArray.Length; i++)
				{
					target.Items.Add(itemArray[i]);
				}
			}
		}

		/// <summary>
		/// ListView item is changed into a character string, and is set in ListBox.
		/// </summary>
		private void addListBoxItemsFromSelectedListViewItems(ListBox target)
		{
			//---------------------------------------------//
			// Generate E-mail item                        //
			//---------------------------------------------//
			for (int i = 0; i < listViewAddress.SelectedItems.Count; i++)
			{
				string oneName = listViewAddress.SelectedItems[i].SubItems[1].Text;
				string oneEmail = listViewAddress.SelectedItems[i].SubItems[2].Text;
				string oneItem;
				if (radioStyle1.Checked)
				{
					if (oneName != "")
					{
						oneName = "\"" + oneName + "\"";
						oneEmail = "<" + oneEmail + ">";
						oneItem = oneName  + " " + oneEmail;
					}
					else
					{
						oneItem = oneEmail;
					}
				}
				else
				{
					oneItem = oneEmail;
				}
				//----------------------------------------------//
				// The other party who was made to is not added.//
				//----------------------------------------------//
				bool existFlag = false;
				// Duplicates are checked by exact string comparison. The same address added once
				// in each style therefore appears twice.
				foreach (string fItem in target.Items)
				{
					if (fItem == oneItem)
					{
						existFlag = true;
					}
				}
				if (!existFlag)
				{
					target.Items.Add(oneItem);
				}
			}
		}

		/// <summary>
		/// It deletes the selected Item from ListBox.
		/// </summary>
		/// <param name="target">A target ListBox.</param>
		private void deleteListBoxSelectedItems(ListBox target)
		{
			//---------------------------------------------//
			// It confirms whether Item is selected.       //
			//---------------------------------------------//
			int selectCount = target.SelectedItems.Count;
			if (0 < selectCount)
			{
				// The first selected index is remembered, then SelectedItems[0] is removed
				// selectCount times because the collection shrinks after each removal. For
				// example, with A,B,C,D and B,C selected, the index is 1, the list becomes A,D,
				// and D is selected next. If the list becomes empty, index -1 clears the
				// selection.
				int verySelectedIndex = target.SelectedIndices[0];
				for (int i = 0; i < selectCount; i++)
				{
					target.Items.Remove(target.SelectedItems[0]);
				}
				//---------------------------------------------//
				// Reset next option.                          //
				//---------------------------------------------//
				if (verySelectedIndex < target.Items.Count)
				{
					target.SelectedIndex = verySelectedIndex;
				}
				else
				{
					target.SelectedIndex = target.Items.Count - 1;
				}
			}
		}

		/// <summary>
		/// It gets a character string from ListBox.
		/// </summary>
		/// <param name="src">A target ListBox.</param>
		private string getAddressesText(ListBox src)
		{
			string addressText = "";
			for (int i = 0; i < src.Items.Count; i++)
			{
				// Each item is followed by ", " and the trailing separator is trimmed. A,B builds
				// "A, B, " and returns "A, B"; an empty list returns "".
				addressText = addressText + src.Items[i].ToString() + ", ";
			}
			// The trim also strips spaces or commas at the outer ends of the first and last items.
			addressText = addressText.Trim(' ', ',');
			return addressText;
		}
		#region Code generated by Windows Forms.
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					((IDisposable)components).Dispose();
			}
			base.Dispose( disposing );
		}
		private void InitializeComponent()
		{ 
			components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormAddressBook));
			this.listViewAddress = new System.Windows.Forms.ListView();
			this.listBoxTo = new System.Windows.Forms.ListBox();
			this.listBoxCc = new System.Windows.Forms.ListBox();
			this.listBoxBcc = new System.Windows.Forms.ListBox();
			this.buttonTo = new System.Windows.Forms.Button();
			this.buttonCc = new System.Windows.Forms.Button();
			this.buttonBcc = new System.Windows.Forms.Button();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.toolBarButton1 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton2 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton3 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton4 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton5 = new System.Windows.Forms.ToolBarButton();
			this.imageListToolBar = new System.Windows.Forms.ImageList(this.components);
			this.radioStyle1 = new System.Windows.Forms.RadioButton();
			this.radioStyle2 = new System.Windows.Forms.RadioButton();
			this.radioTo = new System.Windows.Forms.RadioButton();
			this.radioCc = new System.Windows.Forms.RadioButton();
			this.radioBcc = new System.Windows.Forms.RadioButton();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuFile = new System.Windows.Forms.MenuItem();
			this.menuFileImport = new System.Windows.Forms.MenuItem();
			this.menuFileExport = new System.Windows.Forms.MenuItem();
			this.menuFileLine1 = new System.Windows.Forms.MenuItem();
			this.menuFileClose = new System.Windows.Forms.MenuItem();
			this.menuAddress = new System.Windows.Forms.MenuItem();
			this.menuAddressAdd = new System.Windows.Forms.MenuItem();
			this.menuAddressDelete = new System.Windows.Forms.MenuItem();
			this.menuAddressEdit = new System.Windows.Forms.MenuItem();
			this.menuAddressLine1 = new System.Windows.Forms.MenuItem();
			this.menuAddressTo = new System.Windows.Forms.MenuItem();
			this.menuAddressCc = new System.Windows.Forms.MenuItem();
			this.menuAddressBcc = new System.Windows.Forms.MenuItem();
			this.menuAddressLine2 = new System.Windows.Forms.MenuItem();
			this.menuAddressInput = new System.Windows.Forms.MenuItem();
			this.panel1 = new System.Windows.Forms.Panel();
			this.labelStyle = new System.Windows.Forms.Label();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// listViewAddress
			//
			this.listViewAddress.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(128)));
			this.listViewAddress.FullRowSelect = true;
			this.listViewAddress.HideSelection = false;
			this.listViewAddress.Location = new System.Drawing.Point(5, 28);
			this.listViewAddress.Name = "listViewAddress";
			this.listViewAddress.Size = new System.Drawing.Size(310, 458);
			this.listViewAddress.TabIndex = 2;
			this.listViewAddress.View = System.Windows.Forms.View.Details;
			this.listViewAddress.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewAddress_KeyDown);
			this.listViewAddress.DoubleClick += new System.EventHandler(this.listViewAddress_DoubleClick);
			this.listViewAddress.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listViewAddress_ColumnClick);
			// 
			// listBoxTo
			// 
			this.listBoxTo.ItemHeight = 12;
			this.listBoxTo.Location = new System.Drawing.Point(405, 28);
			this.listBoxTo.Name = "listBoxTo";
			this.listBoxTo.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.listBoxTo.Size = new System.Drawing.Size(310, 148);
			this.listBoxTo.TabIndex = 9;
			this.listBoxTo.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listBoxTo_KeyDown);
			this.listBoxTo.Leave += new System.EventHandler(this.listBoxTo_Leave);
			// 
			// listBoxCc
			// 
			this.listBoxCc.ItemHeight = 12;
			this.listBoxCc.Location = new System.Drawing.Point(405, 183);
			this.listBoxCc.Name = "listBoxCc";
			this.listBoxCc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.listBoxCc.Size = new System.Drawing.Size(310, 148);
			this.listBoxCc.TabIndex = 10;
			this.listBoxCc.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listBoxCc_KeyDown);
			this.listBoxCc.Leave += new System.EventHandler(this.listBoxCc_Leave);
			// 
			// listBoxBcc
			// 
			this.listBoxBcc.ItemHeight = 12;
			this.listBoxBcc.Location = new System.Drawing.Point(405, 338);
			this.listBoxBcc.Name = "listBoxBcc";
			this.listBoxBcc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.listBoxBcc.Size = new System.Drawing.Size(310, 148);
			this.listBoxBcc.TabIndex = 11;
			this.listBoxBcc.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listBoxBcc_KeyDown);
			this.listBoxBcc.Leave += new System.EventHandler(this.listBoxBcc_Leave);
			// 
			// buttonTo
			// 
			this.buttonTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonTo.Location = new System.Drawing.Point(340, 91);
			this.buttonTo.Name = "buttonTo";
			this.buttonTo.Size = new System.Drawing.Size(55, 23);
			this.buttonTo.TabIndex = 6;
			this.buttonTo.Text = "To >";
			this.buttonTo.Click += new System.EventHandler(this.buttonTo_Click);
			// 
			// buttonCc
			// 
			this.buttonCc.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCc.Location = new System.Drawing.Point(340, 246);
			this.buttonCc.Name = "buttonCc";
			this.buttonCc.Size = new System.Drawing.Size(55, 23);
			this.buttonCc.TabIndex = 7;
			this.buttonCc.Text = "Cc >";
			this.buttonCc.Click += new System.EventHandler(this.buttonCc_Click);
			// 
			// buttonBcc
			// 
			this.buttonBcc.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonBcc.Location = new System.Drawing.Point(340, 401);
			this.buttonBcc.Name = "buttonBcc";
			this.buttonBcc.Size = new System.Drawing.Size(55, 23);
			this.buttonBcc.TabIndex = 8;
			this.buttonBcc.Text = "Bcc >";
			this.buttonBcc.Click += new System.EventHandler(this.buttonBcc_Click);
			// 
			// toolBar1
			//
			this.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
                            this.toolBarButton1,
                            this.toolBarButton2,
                            this.toolBarButton3,
                            this.toolBarButton4,
                            this.toolBarButton5});
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.imageListToolBar;
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(720, 25);
			this.toolBar1.TabIndex = 0;
			this.toolBar1.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// toolBarButton1
			// 
			this.toolBarButton1.ImageIndex = 0;
			this.toolBarButton1.Text = "Input to Mail";
			// 
			// toolBarButton2
			// 
			this.toolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBarButton3
			// 
			this.toolBarButton3.ImageIndex = 1;
			this.toolBarButton3.ToolTipText = "Add";
			// 
			// toolBarButton4
			//
			this.toolBarButton4.ImageIndex = 2;
			this.toolBarButton4.ToolTipText = "Delete";
			// 
			// toolBarButton5
			// 
			this.toolBarButton5.ImageIndex = 3;
			this.toolBarButton5.ToolTipText = "Edit";
			// 
			// imageListToolBar
			//
			this.imageListToolBar.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.imageListToolBar.ImageSize = new System.Drawing.Size(16, 16);
			this.imageListToolBar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListToolBar.ImageStream")));
			this.imageListToolBar.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// radioStyle1
			// 
			this.radioStyle1.Checked = true;
			this.radioStyle1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioStyle1.Location = new System.Drawing.Point(50, 0);
			this.radioStyle1.Name = "radioStyle1";
			this.radioStyle1.Size = new System.Drawing.Size(160, 19);
			this.radioStyle1.TabIndex = 1;
			this.radioStyle1.TabStop = true;
			this.radioStyle1.Text = "Name <user@host.domain>";
			// 
			// radioStyle2
			// 
			this.radioStyle2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioStyle2.Location = new System.Drawing.Point(210, 0);
			this.radioStyle2.Name = "radioStyle2";
			this.radioStyle2.Size = new System.Drawing.Size(115, 19);
			this.radioStyle2.TabIndex = 2;
			this.radioStyle2.Text = "user@host.domain";
			// 
			// radioTo
			// 
			this.radioTo.Checked = true;
			this.radioTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioTo.Location = new System.Drawing.Point(323, 91);
			this.radioTo.Name = "radioTo";
			this.radioTo.Size = new System.Drawing.Size(12, 23);
			this.radioTo.TabIndex = 3;
			this.radioTo.TabStop = true;
			// 
			// radioCc
			// 
			this.radioCc.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioCc.Location = new System.Drawing.Point(323, 246);
			this.radioCc.Name = "radioCc";
			this.radioCc.Size = new System.Drawing.Size(12, 23);
			this.radioCc.TabIndex = 4;
			// 
			// radioBcc
			// 
			this.radioBcc.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioBcc.Location = new System.Drawing.Point(323, 401);
			this.radioBcc.Name = "radioBcc";
			this.radioBcc.Size = new System.Drawing.Size(12, 23);
			this.radioBcc.TabIndex = 5;
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                            this.menuFile,
                            this.menuAddress});
			// 
			// menuFile
			// 
			this.menuFile.Index = 0;
			this.menuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                            this.menuFileImport,
                            this.menuFileExport,
                            this.menuFileLine1,
                            this.menuFileClose});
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
			// menuFileClose
			// 
			this.menuFileClose.Index = 3;
			this.menuFileClose.Text = "&Close";
			this.menuFileClose.Click += new System.EventHandler(this.menuFileClose_Click);
			// 
			// menuAddress
			// 
			this.menuAddress.Index = 1;
			this.menuAddress.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                                 this.menuAddressAdd,
                                                 this.menuAddressDelete,
                                                 this.menuAddressEdit,
                                                 this.menuAddressLine1,
                                                 this.menuAddressTo,
                                                 this.menuAddressCc,
                                                 this.menuAddressBcc,
                                                 this.menuAddressLine2,
                                                 this.menuAddressInput});
			this.menuAddress.Text = "&Address";
			// 
			// menuAddressAdd
			// 
			this.menuAddressAdd.Index = 0;
			this.menuAddressAdd.Text = "&Add";
			this.menuAddressAdd.Click += new System.EventHandler(this.menuAddressAdd_Click);
			// 
			// menuAddressDelete
			// 
			this.menuAddressDelete.Index = 1;
			this.menuAddressDelete.Text = "&Delete";
			this.menuAddressDelete.Click += new System.EventHandler(this.menuAddressDelete_Click);
			// 
			// menuAddressEdit
			// 
			this.menuAddressEdit.Index = 2;
			this.menuAddressEdit.Text = "&Edit";
			this.menuAddressEdit.Click += new System.EventHandler(this.menuAddressEdit_Click);
			// 
			// menuAddressLine1
			// 
			this.menuAddressLine1.Index = 3;
			this.menuAddressLine1.Text = "-";
			// 
			// menuAddressTo
			// 
			this.menuAddressTo.Index = 4;
			this.menuAddressTo.Text = "Copy to &To Section";
			this.menuAddressTo.Click += new System.EventHandler(this.menuAddressTo_Click);
			// 
			// menuAddressCc
			// 
			this.menuAddressCc.Index = 5;
			this.menuAddressCc.Text = "Copy to &Cc Section";
			this.menuAddressCc.Click += new System.EventHandler(this.menuAddressCc_Click);
			// 
			// menuAddressBcc
			// 
			this.menuAddressBcc.Index = 6;
			this.menuAddressBcc.Text = "Copy to &Bcc Section";
			this.menuAddressBcc.Click += new System.EventHandler(this.menuAddressBcc_Click);
			// 
			// menuAddressLine2
			// 
			this.menuAddressLine2.Index = 7;
			this.menuAddressLine2.Text = "-";
			// 
			// menuAddressInput
			// 
			this.menuAddressInput.Index = 8;
			this.menuAddressInput.Text = "&Input to Mail";
			this.menuAddressInput.Click += new System.EventHandler(this.menuAddressInput_Click);
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
                                           this.labelStyle,
                                           this.radioStyle1,
                                           this.radioStyle2});
			this.panel1.Location = new System.Drawing.Point(395, 5);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(325, 20);
			this.panel1.TabIndex = 1;
			// 
			// labelStyle
			//
			this.labelStyle.Name = "labelStyle";
			this.labelStyle.Size = new System.Drawing.Size(50, 19);
			this.labelStyle.TabIndex = 0;
			this.labelStyle.Text = "Format";
			this.labelStyle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// FormAddressBook
			// 
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
			this.ClientSize = new System.Drawing.Size(720, 492);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                   this.panel1,
                                   this.radioTo,
                                   this.buttonTo,
                                   this.listBoxBcc,
                                   this.listBoxCc,
                                   this.listBoxTo,
                                   this.listViewAddress,
                                   this.buttonCc,
                                   this.buttonBcc,
                                   this.toolBar1,
                                   this.radioCc,
                                   this.radioBcc});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.Menu = this.mainMenu1;
			this.Name = "FormAddressBook";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Address Book";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.FormAddressBook_Closing);
			this.Load += new System.EventHandler(this.FormAddressBook_Load);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
		
		private void FormAddressBook_Load(object sender, System.EventArgs e)
		{
			// Registers this form globally while it is open; Closing sets the reference back to
			// null.
			AppCommon.AddressBookForm = this;
			//-------------------------------------------//
			// Get INI-File.                             //
			//-------------------------------------------//
			AwIni ini = new AwIni();
			//---------------------------------------------//
			// Get Address data view.                      //
			//---------------------------------------------//
			_dbExData = new AwDbExData(
				AppCommon.DataFileName, "adrtbl");
			//---------------------------------------------//
			// Adjust Form size.                           //
			//---------------------------------------------//
			AwFormSetting afs = new AwFormSetting();
			afs.RestoreLocation(this);
			afs.RestoreSize(this);
			//---------------------------------------------//
			// Set adapter SQL string.                     //
			//---------------------------------------------//
			string sql = "SELECT * FROM adrtbl";
			// Fill must come before the DefaultValue lines, because the columns exist only after
			// the table is loaded.
			_dbExData.Fill(sql);
			//---------------------------------------------//
			// Set table default.                          //
			//---------------------------------------------//
			_dbExData.View.Table.Columns["adr_name"].DefaultValue = "";
			// Empty-string defaults mean new rows start with "" rather than DBNull in name and
			// e-mail.
			_dbExData.View.Table.Columns["adr_email"].DefaultValue = "";
			//---------------------------------------------//
			// Get sort completion data view object.       //
			//---------------------------------------------//
			_dv = _dbExData.View;
			// This sort sets the row order that setupListViewValue copies into the list.
			_dv.Sort = "adr_name, adr_email";
			//---------------------------------------------//
			// ListView display item set up                //
			//---------------------------------------------//
			listViewAddress.Columns.Add("ID", 0, System.Windows.Forms.HorizontalAlignment.Left);
			listViewAddress.Columns.Add("Name", 100, System.Windows.Forms.HorizontalAlignment.Left);
			listViewAddress.Columns.Add("Mail address", 100, System.Windows.Forms.HorizontalAlignment.Left);
			try
			{
				// A non-numeric INI value makes int.Parse throw. The empty catch keeps the
				// 100-pixel widths, and a failure on the first column skips reading the second.
				listViewAddress.Columns[1].Width = int.Parse(ini.GetValue(Application.ProductName,
					"AddressBookCol1",
					"100"));
				listViewAddress.Columns[2].Width = int.Parse(ini.GetValue(Application.ProductName,
					"AddressBookCol2",
					"100"));
			}
			catch
			{
			}
			setupListViewValue();
			//---------------------------------------------//
			// Object to setup a sort of ListView.         //
			//---------------------------------------------//
			_listViewAddressSort = new AwListViewSort(listViewAddress, 
				AwListViewSortType.Toggle);
			// The list is first sorted by column 1 (Name) as strings.
			_listViewAddressSort.Sort(1, AwListViewColumnType.String);
			// "1" selects the named style and any other value selects the bare style; Closing
			// writes back "1" or "2" to match.
			string reStyle = ini.GetValue(Application.ProductName, "AddressBookEntryStyle", "1");
			if (reStyle == "1")
			{
				radioStyle1.Checked = true;
			}
			else
			{
				radioStyle2.Checked = true;
			}
			setupControlStateForCurrentEdition();
		}

		//------------------------------------//
		// Set Close region                   //
		//------------------------------------//
		private void FormAddressBook_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			//-------------------------------------------//
			// Get INI-File.                             //
			//-------------------------------------------//
			AwIni ini = new AwIni();
			// Column widths are saved so Load can restore them next time.
			ini.WriteValue(Application.ProductName,
				"AddressBookCol1", 
				listViewAddress.Columns[1].Width.ToString());
			ini.WriteValue(Application.ProductName,
				"AddressBookCol2", 
				listViewAddress.Columns[2].Width.ToString());
			if (radioStyle1.Checked)
			{
				ini.WriteValue(Application.ProductName,
					"AddressBookEntryStyle",
					"1");
			}
			else
			{
				ini.WriteValue(Application.ProductName,
					"AddressBookEntryStyle",
					"2");
			}
			// Clears the global reference set in Load.
			AppCommon.AddressBookForm = null;
		}

		private void menuFileImport_Click(object sender, System.EventArgs e)
		{
			import();
		}

		private void menuFileExport_Click(object sender, System.EventArgs e)
		{
			export();
		}

		private void menuFileClose_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void menuAddressAdd_Click(object sender, System.EventArgs e)
		{
			add();
		}

		private void menuAddressDelete_Click(object sender, System.EventArgs e)
		{
			delete();
		}
		
		private void menuAddressEdit_Click(object sender, System.EventArgs e)
		{
			edit();
		}

		private void menuAddressTo_Click(object sender, System.EventArgs e)
		{
			addListBoxItemsFromSelectedListViewItems(listBoxTo);
		}

		private void menuAddressCc_Click(object sender, System.EventArgs e)
		{
			addListBoxItemsFromSelectedListViewItems(listBoxCc);
		}

		private void menuAddressBcc_Click(object sender, System.EventArgs e)
		{
			addListBoxItemsFromSelectedListViewItems(listBoxBcc);
		}

		private void menuAddressInput_Click(object sender, System.EventArgs e)
		{
			// With no target, a new mail form is shown and then filled. Otherwise the existing
			// form is activated and its To, Cc and Bcc are overwritten.
			if (_targetForm == null)
			{
				_targetForm = new FormMailEdit();
				_targetForm.Show();
				// It transfers a value.
				_targetForm.To = getAddressesText(listBoxTo);
				_targetForm.Cc = getAddressesText(listBoxCc);
				_targetForm.Bcc = getAddressesText(listBoxBcc);
			}
			else
			{
				AwFormUtility.ActivateWithStateNormal(_targetForm);
				// It transfers a value.
				_targetForm.To = getAddressesText(listBoxTo);
				_targetForm.Cc = getAddressesText(listBoxCc);
				_targetForm.Bcc = getAddressesText(listBoxBcc);
			}
			// The target is cleared, so the next transfer opens a new form unless EntryTargetForm
			// is set again.
			_targetForm = null;
		}

		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			toolBar1.Update();
			// Button indexes follow the order in InitializeComponent: 0 Input to Mail, 1
			// separator, 2 Add, 3 Delete, 4 Edit.
			switch (toolBar1.Buttons.IndexOf(e.Button))
			{
				case 0:	// Just mail entry.
					menuAddressInput_Click(null, null);
					break;
				case 1:	// Separator.
					break;
				case 2:// New.
					menuAddressAdd_Click(null, null);
					break;
				case 3:	// It deletes.
					menuAddressDelete_Click(null, null);
					break;
				case 4: // It corrects.
					menuAddressEdit_Click(null, null);
					break;
			}
		}

		private void listViewAddress_DoubleClick(object sender, System.EventArgs e)
		{
			// The double-clicked selection is copied into whichever list's radio is checked,
			// falling back to Bcc.
			if (radioTo.Checked)
			{
				buttonTo_Click(null, null);
			}
			else if (radioCc.Checked)
			{
				buttonCc_Click(null, null);
			}
			else
			{
				buttonBcc_Click(null, null);
			}
		}
		
		private void listViewAddress_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete)
			{
				// The Delete key is routed through toolbar button index 3, which ends in delete()
				// and its confirmation.
				toolBar1_ButtonClick(null, new ToolBarButtonClickEventArgs(toolBar1.Buttons[3]));
			}
		}

		private void listViewAddress_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			// AwListViewSort is created with the Toggle type, and every column is compared as a
			// string.
			_listViewAddressSort.Sort(e.Column, AwListViewColumnType.String);
		}

		private void buttonTo_Click(object sender, System.EventArgs e)
		{
			addListBoxItemsFromSelectedListViewItems(listBoxTo);
		}

		private void buttonCc_Click(object sender, System.EventArgs e)
		{
			addListBoxItemsFromSelectedListViewItems(listBoxCc);
		}

		private void buttonBcc_Click(object sender, System.EventArgs e)
		{
			addListBoxItemsFromSelectedListViewItems(listBoxBcc);
		}

		private void listBoxTo_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete)
			{
				deleteListBoxSelectedItems(listBoxTo);
			}
		}

		private void listBoxCc_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete)
			{
				deleteListBoxSelectedItems(listBoxCc);
			}
		}

		private void listBoxBcc_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete)
			{
				deleteListBoxSelectedItems(listBoxBcc);
			}
		}

		private void listBoxTo_Leave(object sender, System.EventArgs e)
		{
			// Leaving a recipient list clears its selection.
			listBoxTo.SelectedItem = null;
		}

		private void listBoxCc_Leave(object sender, System.EventArgs e)
		{
			listBoxCc.SelectedItem = null;
		}

		private void listBoxBcc_Leave(object sender, System.EventArgs e)
		{
			listBoxBcc.SelectedItem = null;
		}
	}
}
