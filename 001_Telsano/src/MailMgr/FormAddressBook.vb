' Address book window that lists stored name and email entries from the adrtbl table and lets the
' user build To, Cc and Bcc recipient lists from them. On load, _dbExData is filled from the data
' file, its sorted view becomes _dv, and setupListViewValue copies that view into listViewAddress.
' Add, edit and delete change rows in _dv.Table, call _dbExData.Update, then rebuild the list.
' Selected entries are formatted and appended, skipping duplicates, to one of three list boxes,
' whose items are joined into comma-separated text for the To, Cc and Bcc properties or for a
' FormMailEdit. Column widths and the entry style are loaded from settings and saved on closing,
' and AppCommon.AddressBookForm points to this form while it is open.
Imports Telsano.Data
Imports Telsano.Text
Imports Telsano.Mail
Imports Telsano.File
Imports Telsano.Setting
Imports Telsano.WinContStat
Imports Telsano.Utility

Namespace MailMgr
   Public Class FormAddressBook

      ' Class variables
      Private _dbExData As AwDbExData
      ''' <summary>
      ''' View sorted by name, then email. Its row order is the order of listViewAddress, and its
      ''' Table is where rows are added, found and deleted.
      ''' </summary>
      Private _dv As DataView

      ' Member variables
      Private _targetForm As FormMailEdit = Nothing

      Public Sub New()

         ' This call is required by the Windows Form Designer.
         InitializeComponent()

      End Sub

      Public WriteOnly Property EntryTargetForm() As FormMailEdit
         Set(ByVal value As FormMailEdit)
            _targetForm = value
         End Set
      End Property

      Public WriteOnly Property FlagNumber() As Integer
         ' To input address
         ' 1:To  2:Cc  3:Bcc
         Set(ByVal value As Integer)
            ' The checked radio button decides which list a double-click fills. Any value other
            ' than 2 or 3 selects To.
            Select Case value
               Case 1
                  radioTo.Checked = True
               Case 2
                  radioCc.Checked = True
               Case 3
                  radioBcc.Checked = True
               Case Else
                  radioTo.Checked = True
            End Select
         End Set
      End Property

      Public Property [To]() As String
         Get
            ' The getter joins the items with ", ". The setter replaces them with the addresses
            ' parsed from the text, so reading after writing returns the re-joined parsed form.
            Return Me.getAddressesText(listBoxTo)
         End Get
         Set(ByVal value As String)
            listBoxTo.Items.Clear()
            addListBoxItemsFromAddressText(value, listBoxTo)
         End Set
      End Property

      Public Property Cc() As String
         Get
            Return Me.getAddressesText(listBoxCc)
         End Get
         Set(ByVal value As String)
            listBoxCc.Items.Clear()
            addListBoxItemsFromAddressText(value, listBoxCc)
         End Set
      End Property

      Public Property Bcc() As String
         Get
            Return Me.getAddressesText(listBoxBcc)
         End Get
         Set(ByVal value As String)
            listBoxBcc.Items.Clear()
            addListBoxItemsFromAddressText(value, listBoxBcc)
         End Set
      End Property

      Private Sub add()
         Dim dlg As New FormDlgAddressEdit()
         ' Nothing changes unless the dialog returns OK. The fresh Guid stored in adr_id is what
         ' later lets the row be found again from the hidden ID column.
         If dlg.ShowDialog() = DialogResult.OK Then
            Dim newId As Guid = Guid.NewGuid()
            Dim dr As DataRow = _dv.Table.NewRow()
            dr("adr_id") = newId
            dr("adr_name") = dlg.Fn
            dr("adr_email") = dlg.Email
            dr.EndEdit()
            _dv.Table.Rows.Add(dr)
            _dbExData.Update()
            ' Rebuilding the list places the new entry by the view's name and email sort, not at
            ' the end.
            setupListViewValue()
         End If
      End Sub

      Private Sub delete()
         If 0 < Me.listViewAddress.SelectedItems.Count Then
            Dim msg As String = "Do you allow delete?    "
            ' Button2 as the default makes No preselected, so pressing Enter does not delete.
            If MessageBox.Show(msg, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
               ' Every selected row is marked deleted before a single Update call. The list view
               ' is rebuilt only after the loop, so the selection indices stay valid while
               ' looping.
               For i As Integer = 0 To Me.listViewAddress.SelectedItems.Count - 1
                  ' The Guid is parsed back from the text of the hidden first subitem and used to
                  ' find the row.
                  Dim rowId As Guid = New System.Guid(Me.listViewAddress.SelectedItems(i).SubItems(0).Text)
                  Dim selectDr As DataRow = _dv.Table.Rows.Find(rowId)
                  selectDr.Delete()
               Next
               _dbExData.Update()
               setupListViewValue()
            End If
         End If
      End Sub

      Private Sub edit()
         If 0 < listViewAddress.SelectedItems.Count Then

            ' Only the first selected item is edited, even when several are selected.
            Dim rowId As Guid = New System.Guid(Me.listViewAddress.SelectedItems(0).SubItems(0).Text)
            Dim selectDr As DataRow = _dv.Table.Rows.Find(rowId)
            Dim dlg As New FormDlgAddressEdit()
            dlg.Fn = selectDr("adr_name").ToString()
            dlg.Email = selectDr("adr_email").ToString()
            If dlg.ShowDialog() = DialogResult.OK Then
               ' BeginEdit and EndEdit group both field changes into one edit before Update writes
               ' them.
               selectDr.BeginEdit()
               selectDr("adr_name") = dlg.Fn
               selectDr("adr_email") = dlg.Email
               selectDr.EndEdit()
               _dbExData.Update()
               setupListViewValue()
            End If
         End If
      End Sub

      Private Sub setupControlStateForCurrentEdition()
         ' Any edition name other than exactly "Professional Edition" disables import and export
         ' and makes the column headers nonclickable.
         If AppValue.EditionName <> "Professional Edition" Then
            Me.menuFileImport.Enabled = False
            Me.menuFileExport.Enabled = False
            Me.listViewAddress.HeaderStyle = ColumnHeaderStyle.Nonclickable

            If AppValue.EditionName = "Light Edition" Then
            End If
         End If
      End Sub

      Private Sub setupListViewValue()
         ' The list is rebuilt from scratch on each call. BeginUpdate and EndUpdate suppress
         ' redrawing for each added item.
         Me.listViewAddress.BeginUpdate()
         Me.listViewAddress.Items.Clear()
         For i As Integer = 0 To _dv.Count - 1
            Dim col(2) As String
            ' col(0) holds the Guid as text in the zero-width column that delete and edit read
            ' back.
            col(0) = _dv(i)("adr_id").ToString()
            col(1) = _dv(i)("adr_name").ToString()
            col(2) = _dv(i)("adr_email").ToString()
            Dim lv As New ListViewItem(col)
            Me.listViewAddress.Items.Add(lv)
         Next

         Me.listViewAddress.EndUpdate()
      End Sub

      Private Sub addListBoxItemsFromAddressText(ByVal addressesText As String, ByVal target As ListBox)
         Dim theAddressArray As String() = AwMessageProcessing.ConvertToAddressArray(addressesText)
         ' If the parser returns Nothing, the target is left as it is; after the property setters'
         ' Clear, that means empty.
         If theAddressArray IsNot Nothing Then
            For i As Integer = 0 To theAddressArray.Length - 1
               target.Items.Add(theAddressArray(i))
            Next
         End If
      End Sub

      Private Sub addListBoxItemsFromSelectedListViewItems(ByVal target As ListBox)
         For i As Integer = 0 To Me.listViewAddress.SelectedItems.Count - 1
            Dim name As String = Me.listViewAddress.SelectedItems(i).SubItems(1).Text
            Dim email As String = Me.listViewAddress.SelectedItems(i).SubItems(2).Text
            Dim newItem As String
            ' Entry style index 0 with a non-empty name gives the quoted form, e.g. name N and
            ' email E become "N" <E>. Any other index, or an empty name, gives the bare email.
            If Me.toolStripComboBox1.SelectedIndex = 0 Then
               If name <> "" Then
                  name = """" & name & """"
                  email = "<" & email & ">"
                  newItem = name & " " & email
               Else
                  newItem = email
               End If
            Else
               newItem = email
            End If


            ' Duplicates are detected by exact, case-sensitive string comparison, so the same
            ' email in the other entry style is added again.
            Dim exist As Boolean = False
            For Each item As String In target.Items
               If item = newItem Then
                  exist = True
               End If
            Next

            If exist = False Then
               target.Items.Add(newItem)
            End If
         Next
      End Sub

      Private Sub deleteListBoxSelectedItems(ByVal target As ListBox)
         Dim count As Integer = target.SelectedItems.Count
         If 0 < count Then
            ' The first selected position is remembered before removal so the selection can be
            ' restored near it afterwards.
            Dim index As Integer = target.SelectedIndices(0)
            For i As Integer = 0 To count - 1
               ' SelectedItems(0) is removed count times because each removal shrinks the
               ' selection. For example, with A,B,C,D and B and D selected, index is 1; after
               ' removal A,C remain, and 1 < 2 selects C.
               target.Items.Remove(target.SelectedItems(0))
            Next
            If index < target.Items.Count Then
               target.SelectedIndex = index
            Else
               ' When the list becomes empty, this sets -1, which leaves nothing selected.
               target.SelectedIndex = target.Items.Count - 1
            End If
         End If
      End Sub

      Private Function getAddressesText(ByVal src As ListBox) As String
         Dim addressesText As String = ""
         For i As Integer = 0 To src.Items.Count - 1
            ' Each item is followed by ", ". For example, items a and b give "a, b, ".
            addressesText &= src.Items(i).ToString() & ", "
         Next
         ' Trimming spaces and commas from both ends turns "a, b, " into "a, b". An empty list
         ' returns "".
         addressesText = addressesText.Trim(" "c, ","c)
         Return addressesText
      End Function

      Private Sub FormAddressBook_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

         ' Registers the open window for other code; the reference is cleared again in
         ' FormClosing.
         AppCommon.AddressBookForm = Me

         Dim configIni As New Telsano.Setting.AwIni
         ' Create binded data table.
         _dbExData = New AwDbExData(AppCommon.DataFileName, "adrtbl")
         ' Restore size and location
         Dim settings As New AwFormSetting()
         settings.RestoreLocation(Me)
         settings.RestoreSize(Me)

         Dim selectText As String = "SELECT * FROM adrtbl"
         _dbExData.Fill(selectText)
         ' Empty-string defaults make a new row left without a value hold "" instead of DBNull.
         _dbExData.View.Table.Columns("adr_name").DefaultValue = ""
         _dbExData.View.Table.Columns("adr_email").DefaultValue = ""
         _dv = _dbExData.View
         _dv.Sort = "adr_name, adr_email"

         ' A width of 0 hides the Guid while keeping it as SubItems(0) for delete and edit.
         Me.listViewAddress.Columns.Add("ID", 0, HorizontalAlignment.Left)
         Me.listViewAddress.Columns.Add("Name", 100, HorizontalAlignment.Left)
         Me.listViewAddress.Columns.Add("Mail address", 100, HorizontalAlignment.Left)

         ' A stored width that fails to parse keeps the default of 100. If the first one fails,
         ' the second is not read.
         Try
            Me.listViewAddress.Columns(1).Width = Integer.Parse(configIni.GetValue(Application.ProductName, "AddressBookCol1", "100"))
            Me.listViewAddress.Columns(2).Width = Integer.Parse(configIni.GetValue(Application.ProductName, "AddressBookCol2", "100"))
         Catch
            ' Not to do
         End Try

         Me.setupListViewValue()

         Dim entryStyle As String = configIni.GetValue(Application.ProductName, "AddressBookEntryStyle", "0")
         ' Text that is not a number, or a number outside the combo's range, lands in Catch and
         ' falls back to index 0, the quoted-name style.
         Try
            Me.toolStripComboBox1.SelectedIndex = Integer.Parse(entryStyle)
         Catch
            Me.toolStripComboBox1.SelectedIndex = 0
         End Try

         ' Runs after the list is filled, so the edition check only changes menu state and header
         ' style.
         Me.setupControlStateForCurrentEdition()
      End Sub

      Private Sub FormAddressBook_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
         ' Writes the same keys that Load reads, so widths and entry style survive to the next
         ' opening.
         Dim configIni As New Telsano.Setting.AwIni
         configIni.WriteValue(Application.ProductName, "AddressBookCol1", Me.listViewAddress.Columns(1).Width.ToString())
         configIni.WriteValue(Application.ProductName, "AddressBookCol2", Me.listViewAddress.Columns(2).Width.ToString())
         configIni.WriteValue(Application.ProductName, "AddressBookEntryStyle", Me.toolStripComboBox1.SelectedIndex.ToString())
         AppCommon.AddressBookForm = Nothing
      End Sub

      Private Sub menuFileImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileImport.Click

      End Sub

      Private Sub menuFileExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileExport.Click

      End Sub

      Private Sub menuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileClose.Click
         Me.Close()
      End Sub

      Private Sub menuAddressAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressAdd.Click
         Me.add()
      End Sub

      Private Sub menuAddressDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressDelete.Click
         Me.delete()
      End Sub

      Private Sub menuAddressEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressEdit.Click
         Me.edit()
      End Sub


      Private Sub menuAddressTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressTo.Click
         addListBoxItemsFromSelectedListViewItems(listBoxTo)
      End Sub

      Private Sub menuAddressCc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressCc.Click
         addListBoxItemsFromSelectedListViewItems(listBoxCc)
      End Sub

      Private Sub menuAddressBcc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressBcc.Click
         addListBoxItemsFromSelectedListViewItems(listBoxBcc)
      End Sub

      Private Sub menuAddressInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressInput.Click
         ' A new editor is shown before its recipient fields are set. An existing one is restored
         ' and activated, then its To, Cc and Bcc are overwritten.
         If _targetForm Is Nothing Then
            _targetForm = New FormMailEdit()
            _targetForm.Show()
            _targetForm.To = getAddressesText(listBoxTo)
            _targetForm.Cc = getAddressesText(listBoxCc)
            _targetForm.Bcc = getAddressesText(listBoxBcc)
         Else
            AwFormUtility.ActivateWithStateNormal(_targetForm)
            _targetForm.To = getAddressesText(listBoxTo)
            _targetForm.Cc = getAddressesText(listBoxCc)
            _targetForm.Bcc = getAddressesText(listBoxBcc)
         End If
         ' Clearing the reference means each input command targets the assigned editor at most
         ' once.
         _targetForm = Nothing
      End Sub

      Private Sub toolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles toolStrip1.ItemClicked
         ' Repaints the tool strip before the handler may open a modal dialog.
         toolStrip1.Update()
         ' Item positions map to commands: 0 is input, 2 add, 3 delete, 4 edit. Any other position
         ' does nothing.
         Select Case toolStrip1.Items.IndexOf(e.ClickedItem)
            Case 0
               Me.menuAddressInput_Click(Nothing, Nothing)
            Case 2
               Me.menuAddressAdd_Click(Nothing, Nothing)
            Case 3
               Me.menuAddressDelete_Click(Nothing, Nothing)
            Case 4
               Me.menuAddressEdit_Click(Nothing, Nothing)
         End Select
      End Sub

      Private Sub listViewAddress_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewAddress.DoubleClick
         ' Sends the selected entries to the list chosen by the radio buttons; neither To nor Cc
         ' checked means Bcc.
         If radioTo.Checked Then
            buttonTo_Click(Nothing, Nothing)
         ElseIf radioCc.Checked Then
            buttonCc_Click(Nothing, Nothing)
         Else
            buttonBcc_Click(Nothing, Nothing)
         End If
      End Sub

      Private Sub listViewAddress_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles listViewAddress.KeyDown
         If e.KeyCode = Keys.Delete Then
            ' The Delete key goes through tool strip position 3, which the ItemClicked handler
            ' maps to delete with its confirmation.
            toolStrip1_ItemClicked(Nothing, New ToolStripItemClickedEventArgs(toolStrip1.Items(3)))
         End If
      End Sub

      Private Sub listViewAddress_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles listViewAddress.ColumnClick

      End Sub

      Private Sub buttonTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonTo.Click
         addListBoxItemsFromSelectedListViewItems(listBoxTo)
      End Sub

      Private Sub buttonCc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCc.Click
         addListBoxItemsFromSelectedListViewItems(listBoxCc)
      End Sub

      Private Sub buttonBcc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonBcc.Click
         addListBoxItemsFromSelectedListViewItems(listBoxBcc)
      End Sub

      Private Sub listBoxTo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listBoxTo.KeyDown
         If e.KeyCode = Keys.Delete Then
            deleteListBoxSelectedItems(listBoxTo)
         End If
      End Sub

      Private Sub listBoxCc_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listBoxCc.KeyDown
         If e.KeyCode = Keys.Delete Then
            deleteListBoxSelectedItems(listBoxCc)
         End If
      End Sub

      Private Sub listBoxBcc_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listBoxBcc.KeyDown
         If e.KeyCode = Keys.Delete Then
            deleteListBoxSelectedItems(listBoxBcc)
         End If
      End Sub

      Private Sub listBoxTo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxTo.Leave
         ' Clearing the selection on leaving means a later Delete key press only removes items
         ' selected again after focus returns.
         listBoxTo.SelectedItem = Nothing
      End Sub

      Private Sub listBoxCc_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxCc.Leave
         listBoxCc.SelectedItem = Nothing
      End Sub

      Private Sub listBoxBcc_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxBcc.Leave
         listBoxBcc.SelectedItem = Nothing
      End Sub

   End Class
End Namespace
