' Address book window that loads the "adrtbl" table through AwDbExData into a DataView sorted by
' name and e-mail, shows it in a list view, and lets the user add, edit, delete, import and export
' entries. Each data change is written back with Update and then the list view is rebuilt from the
' view by setupListViewValue. Selected entries are copied into the To, Cc and Bcc list boxes in
' the chosen entry style, and the joined text of those boxes is handed to a FormMailEdit. The Load
' handler creates _dbExData and _dv, so every command depends on it having run; Closing saves
' column widths and the entry style to the ini and clears the AppCommon.AddressBookForm reference
' that Load set.
#Region " Declaration "

Imports Telsano
Imports System.IO
Imports System.Resources
Imports System.ComponentModel
Imports Telsano.Mail
Imports Telsano.Text
Imports Telsano.Setting
Imports Telsano.Utility
Imports Telsano.IO
Imports Telsano.Data
Imports Telsano.ComponentExtension
Imports Telsano.Security
Imports Telsano.Exception

#End Region

Namespace MailMgr

Public Class FormAddressBook
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' Only builds the controls. The address data and ini settings are loaded in the Load handler,
    ''' so To, Cc and Bcc set before the form is shown only fill the list boxes.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

#End Region

#Region " Class members (target)"

    ''' <summary>
    ''' Mail edit form that receives the addresses when Input is chosen. Nothing makes that command
    ''' create and show a new FormMailEdit. The field is cleared after every hand-off, so a value
    ''' set through EntryTargetForm is used for one hand-off only.
    ''' </summary>
    Private _targetForm As FormMailEdit = Nothing

    Public WriteOnly Property EntryTargetForm() As FormMailEdit
        Set(ByVal value As FormMailEdit)
            _targetForm = value
        End Set
    End Property

#End Region

#Region " Class members (Form Controll)"

    ''' <summary>
    ''' Chooses which radio button is checked, and that decides which list box a double-click in the
    ''' list view fills: 1 is To, 2 is Cc, 3 is Bcc. Any other value, including 0, falls back to To.
    ''' </summary>
    Public WriteOnly Property FlagNumber() As Integer
        Set(ByVal value As Integer)
            Select Case value
                Case 1
                    Me.radioTo.Checked = True
                Case 2
                    Me.radioCc.Checked = True
                Case 3
                    Me.radioBcc.Checked = True
                Case Else
                    Me.radioTo.Checked = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Get joins the box's items with ", " through getAddressesText. Set clears the box and refills
    ''' it from the parsed text, so an empty or unparsable value leaves the box empty.
    ''' </summary>
    Public Property [To]() As String
        Get
            Return getAddressesText(Me.listBoxTo)
        End Get

        Set(ByVal value As String)
            Me.listBoxTo.Items.Clear()
            addListBoxItemsFromAddressText(value, Me.listBoxTo)
        End Set
    End Property

    ''' <summary>
    ''' Works like To, but on the Cc list box.
    ''' </summary>
    Public Property Cc() As String
        Get
            Return getAddressesText(Me.listBoxCc)
        End Get

        Set(ByVal value As String)
            Me.listBoxCc.Items.Clear()
            addListBoxItemsFromAddressText(value, Me.listBoxCc)
        End Set
    End Property

    ''' <summary>
    ''' Works like To, but on the Bcc list box.
    ''' </summary>
    Public Property Bcc() As String
        Get
            Return getAddressesText(Me.listBoxBcc)
        End Get

        Set(ByVal value As String)
            Me.listBoxBcc.Items.Clear()
            addListBoxItemsFromAddressText(value, Me.listBoxBcc)
        End Set
    End Property
#End Region

#Region " Class members (DbEx)"

    ''' <summary>
    ''' Access object for the "adrtbl" table, created in Load. Its Update writes every pending
    ''' added, changed or deleted row back to the data file.
    ''' </summary>
    Private _dbExData As AwDbExData
    ''' <summary>
    ''' View over the filled table, sorted by adr_name and then adr_email. The list view lists its
    ''' rows in this order, and new rows are added to its Table.
    ''' </summary>
    Private _dv As DataView

#End Region

#Region " Class members (sort)"

    ''' <summary>
    ''' Column sorter for the list view. It is built in Load after the first fill, with the Toggle
    ''' mode.
    ''' </summary>
    Private _listViewAddressSort As AwListViewSort

#End Region

#Region " Class methods (menu command)"

    Private Sub import()
        ' File open
        Dim fileNames() As String = AwFileDialog.GetOpenFileNames("Import", "", "vCard files (*.vcf)|*.vcf")
        ' A Nothing result ends the import before any row is created.
        If fileNames Is Nothing Then
            Exit Sub
        End If

        ' Read vCard
        Cursor.Current = Cursors.WaitCursor
        ' Each card of a file (up to its END line) gives a new row with a fresh Guid key; lines
        ' after the last END give one more row only when they hold a name or address. A missing
        ' FN or EMAIL line leaves "".
        For cnt As Integer = 0 To fileNames.Length - 1
            Dim uniqueKey = Guid.NewGuid
            Dim name As String = ""
            Dim email As String = ""

            ' Encoding.Default is the system ANSI code page. export writes with the same encoding,
            ' so exported files read back unchanged.
            Dim sr As New StreamReader(fileNames(cnt), System.Text.Encoding.Default)
            While 0 <= sr.Peek()
                Dim curentLine As String = sr.ReadLine()
                ' Both tests compare in upper case, so "fn:" and "Email:" also match.
                ' Split(":")(1) keeps only the text between the first and a possible second colon,
                ' so "FN:Doe:Jr" gives "Doe".
                If curentLine.ToUpper.StartsWith("FN") = True Then
                    name = curentLine.Split(":")(1)
                ElseIf curentLine.ToUpper.StartsWith("EMAIL") = True Then
                    email = curentLine.Split(":")(1)
                End If
                ' A row is flushed at each END line. At end of file a row is also flushed when a
                ' name or address is still pending, which covers a last card with no END line.
                If curentLine.ToUpper.StartsWith("END") = True _
                        OrElse (sr.Peek() < 0 AndAlso (name <> "" OrElse email <> "")) Then
                    Dim drAddress As DataRow = _dv.Table.NewRow()
                    drAddress.BeginEdit()
                    drAddress("adr_id") = uniqueKey
                    drAddress("adr_name") = name
                    drAddress("adr_email") = email
                    drAddress.EndEdit()
                    _dv.Table.Rows.Add(drAddress)
                    ' Resets the key and fields so the next card in the same file becomes a
                    ' separate row and does not inherit values.
                    uniqueKey = Guid.NewGuid : name = "" : email = ""
                End If
            End While
            sr.Close()
            sr = Nothing
            GC.Collect() : GC.WaitForPendingFinalizers()

            ' Saves and redisplays after each file, so the rows of earlier files are already
            ' stored before the next file is read.
            _dbExData.Update()
            setupListViewValue()
        Next

        Dim msg As String = "Completed the import.    "
        MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Writes one vCard 3.0 file per selected list view row, looking each row up by the Guid held
    ''' in column 0.
    ''' </summary>
    Private Sub export()
        If Me.listViewAddress.SelectedIndices.Count = 0 Then
            Dim msg As String = "There are not selected addresses.    "
            MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim msg2 As String = "Selected addresses are exported.    "
        Dim msgResult As DialogResult = MessageBox.Show(msg2, "Confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
        If msgResult = DialogResult.Cancel Then
            Exit Sub
        End If

        Dim folderDialog As New AwFolderDialog()
        Dim destinationPath As String = folderDialog.GetDirectory("Select", "Please select a destination folder.", "")
        ' An empty string means no folder was chosen, and nothing is written.
        If destinationPath = "" Then
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor
        For cnt As Integer = 0 To Me.listViewAddress.SelectedItems.Count - 1
            Dim dr As DataRow
            ' Column 0 holds adr_id as text. It is parsed back into a Guid and used as the primary
            ' key value for GetDataRow.
            Dim uniqueKey As New Guid(Me.listViewAddress.SelectedItems(cnt).SubItems(0).Text)
            dr = _dbExData.GetDataRow(New Object() {uniqueKey})

            Dim name As String = dr("adr_name").ToString
            Dim email As String = dr("adr_email").ToString

            ' The name is made into an allowed file name, and the full path goes through
            ' ConvertToUniquePath before the writer opens it. The writer is opened with append
            ' False.
            Dim safeFileName As String = AwFileProcessing.ConvertToAllowedFileName(name)
            Dim uniquePath As String = AwFileProcessing.ConvertToUniquePath(destinationPath & "\" & safeFileName & ".vcf")

            Dim sw As New StreamWriter(uniquePath, False, System.Text.Encoding.Default)
            sw.WriteLine("BEGIN:VCARD")
            sw.WriteLine("VERSION:3.0")
            sw.WriteLine("FN:" & name)
            sw.WriteLine("N:" & name & ";")
            ' This line starts with EMAIL and ends with the address after its only colon, so
            ' import's prefix test and colon split read the address back.
            sw.WriteLine("EMAIL;TYPE=INTERNET,PREF:" & email)
            sw.WriteLine("END:VCARD")
            sw.Close()
            sw = Nothing
            GC.Collect() : GC.WaitForPendingFinalizers()
        Next

        GC.Collect() : GC.WaitForPendingFinalizers()
        Cursor.Current = Cursors.Default

        Dim msg3 As String = "Completed the export.    "
        MessageBox.Show(msg3, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Creates a row with a new Guid key only when the dialog returns OK. A cancelled dialog
    ''' changes nothing.
    ''' </summary>
    Private Sub add()
        Dim dlg As New FormDlgAddressEdit()

        If dlg.ShowDialog = DialogResult.OK Then
            Dim uniqueKey = Guid.NewGuid
            Dim drAddress As DataRow = _dv.Table.NewRow()
            drAddress("adr_id") = uniqueKey
            drAddress("adr_name") = dlg.Fn
            drAddress("adr_email") = dlg.Email
            drAddress.EndEdit()
            _dv.Table.Rows.Add(drAddress)
            _dbExData.Update()
            setupListViewValue()
        End If
    End Sub

    Private Sub delete()
        ' Select Case False runs the branch whose condition is False, so it exits when nothing is
        ' selected.
        Select Case False
            Case 0 < Me.listViewAddress.SelectedItems.Count
                Exit Sub
        End Select

        Dim msg As String = "Do you allow delete?    "
        ' Button2 makes No the default, so pressing Enter does not delete.
        Dim msgResult As DialogResult = MessageBox.Show(msg, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
        If msgResult = DialogResult.Yes Then
            For cnt As Integer = 0 To Me.listViewAddress.SelectedItems.Count - 1
                Dim uniqueKey As New Guid(Me.listViewAddress.SelectedItems(cnt).SubItems(0).Text)
                ' Rows.Find searches the table's primary key. Delete only marks the row, and the
                ' Update call that follows removes the marked rows from the data file.
                Dim dr As DataRow = _dv.Table.Rows.Find(uniqueKey)
                dr.Delete()
            Next
            _dbExData.Update()

            setupListViewValue()
        End If
    End Sub

    ''' <summary>
    ''' Only the first selected row is edited, even when several are selected. The dialog starts
    ''' with that row's current values.
    ''' </summary>
    Private Sub edit()
        If Me.listViewAddress.SelectedItems.Count < 1 Then
            Exit Sub
        End If

        Dim uniqueKey As New Guid(Me.listViewAddress.SelectedItems(0).SubItems(0).Text)
        Dim dr As DataRow = _dv.Table.Rows.Find(uniqueKey)
        Dim dlg As New FormDlgAddressEdit()
        dlg.Fn = dr("adr_name").ToString
        dlg.Email = dr("adr_email").ToString

        If dlg.ShowDialog = DialogResult.OK Then
            dr.BeginEdit()
            dr("adr_name") = dlg.Fn
            dr("adr_email") = dlg.Email
            dr.EndEdit()
            _dbExData.Update()

            setupListViewValue()
        End If

    End Sub

#End Region

#Region " Class methods (Form Control)"

    ''' <summary>
    ''' Any edition name other than "Professional Edition" disables import and export and makes the
    ''' column headers non-clickable.
    ''' </summary>
    Private Sub setupControlStateForCurrentEdition()
        If Not (AppValue.EditionName = "Professional Edition") Then
            ' Unavailable
            Me.menuFileImport.Enabled = False
            Me.menuFileExport.Enabled = False
            Me.listViewAddress.HeaderStyle = ColumnHeaderStyle.Nonclickable
            If AppValue.EditionName = "Light Edition" Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds every list view item from _dv, so the list follows the view's sort order. Column 0
    ''' gets the id text that later lookups parse, and BeginUpdate/EndUpdate keep the control from
    ''' redrawing on each add.
    ''' </summary>
    Private Sub setupListViewValue()
        Me.listViewAddress.BeginUpdate()
        Me.listViewAddress.Items.Clear()
        For cnt As Integer = 0 To Me._dv.Count - 1
            Dim item(2) As String
            item(0) = Me._dv(cnt)("adr_id").ToString
            item(1) = Me._dv(cnt)("adr_name").ToString
            item(2) = Me._dv(cnt)("adr_email").ToString
            Dim newItem As New ListViewItem(item)
            Me.listViewAddress.Items.Add(newItem)
        Next
        Me.listViewAddress.EndUpdate()
    End Sub

    ''' <summary>
    ''' Splits the text into single addresses with ConvertToAddressArray. A Nothing result adds no
    ''' items.
    ''' </summary>
    Private Sub addListBoxItemsFromAddressText(ByVal addressesText As String, ByVal target As ListBox)
        Dim addresses() As String = AwMessageProcessing.ConvertToAddressArray(addressesText)
        If addresses IsNot Nothing Then
            For cnt As Integer = 0 To addresses.Length - 1
                target.Items.Add(addresses(cnt))
            Next
        End If
    End Sub

    Private Sub addListBoxItemsFromSelectedListViewItems(ByVal target As ListBox)

        For cnt As Integer = 0 To Me.listViewAddress.SelectedItems.Count - 1
            Dim adrName As String = Me.listViewAddress.SelectedItems(cnt).SubItems(1).Text
            Dim adrEmail As String = Me.listViewAddress.SelectedItems(cnt).SubItems(2).Text

            ' Edit
            Dim completedEntry As String
            If Me.radioStyle1.Checked = True Then
                Select Case adrName
                    Case ""
                        completedEntry = adrEmail
                    Case Else
                        adrName = """" & adrName & """"
                        adrEmail = "<" & adrEmail & ">"
                        completedEntry = adrName & " " & adrEmail
                End Select
            Else
                completedEntry = adrEmail
            End If

            ' Serch
            Dim isExit As Boolean = False
            ' The duplicate test compares whole strings, so the same address already in the box in
            ' the other style is added again.
            For Each targetItem As String In target.Items
                If targetItem = completedEntry Then
                    isExit = True
                End If
            Next

            ' Add
            If isExit = False Then
                target.Items.Add(completedEntry)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes the selected items and then selects the item now at the first removed position. With
    ''' A,B,C,D and B,C selected, the start index is 1 and D ends up selected.
    ''' </summary>
    Private Sub deleteListBoxSelectedItems(ByVal target As ListBox)
        Dim selectedCount As Integer = target.SelectedItems.Count
        If selectedCount < 1 Then
            Exit Sub
        End If

        Dim currentIndex As Integer = target.SelectedIndices(0)
        For cnt As Integer = 0 To selectedCount - 1
            ' The item at SelectedItems(0) is removed each time because the selection shrinks with
            ' every removal.
            target.Items.Remove(target.SelectedItems(0))
        Next

        If currentIndex < target.Items.Count Then
            target.SelectedIndex = currentIndex
        Else
            ' When the removed items were at the end, the last item is selected. When the box is
            ' now empty, this sets -1, which clears the selection.
            target.SelectedIndex = target.Items.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' Builds "a, b, " and then trims spaces and commas from both ends, giving "a, b". An empty box
    ''' gives "". Leading spaces or commas of the first item are trimmed too.
    ''' </summary>
    Private Function getAddressesText(ByVal src As ListBox) As String
        Dim addressesText As String = ""
        For cnt As Integer = 0 To src.Items.Count - 1
            addressesText &= src.Items.Item(cnt).ToString & ", "
        Next
        addressesText = addressesText.Trim(" ", ",")
        Return addressesText
    End Function
#End Region

#Region " Class event methods (form)"

    Private Sub FormAddressBook_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registers this window in AppCommon while it is open. Closing sets the reference back to
        ' Nothing.
        AppCommon.AddressBookForm = Me

        Dim ini As New AwIni()
        _dbExData = New AwDbExData(AppCommon.DataFileName, "adrtbl")

        Dim formSetting As New AwFormSetting()
        formSetting.RestoreLocation(Me)
        formSetting.RestoreSize(Me)

        ' Sql setting
        Dim getTableSql As String = "SELECT * FROM adrtbl"
        ' The columns exist only after this fill, so the defaults set below must come after it.
        _dbExData.Fill(getTableSql)

        ' Table setting
        _dbExData.View.Table.Columns("adr_name").DefaultValue = ""
        _dbExData.View.Table.Columns("adr_email").DefaultValue = ""

        ' View setting
        _dv = _dbExData.View
        _dv.Sort = "adr_name, adr_email"

        ' Column setting
        Me.listViewAddress.Columns.Add("ID", 0, HorizontalAlignment.Left)
        Me.listViewAddress.Columns.Add("Name", 100, HorizontalAlignment.Left)
        Me.listViewAddress.Columns.Add("Mail address", 100, HorizontalAlignment.Left)
        ' A missing or non-numeric ini value leaves the widths at 100. If the first parse throws,
        ' the second width is not read.
        Try
            Me.listViewAddress.Columns(1).Width = Integer.Parse(ini.GetValue(Application.ProductName, "AddressBookCol1", "100"))
            Me.listViewAddress.Columns(2).Width = Integer.Parse(ini.GetValue(Application.ProductName, "AddressBookCol2", "100"))
        Catch
        End Try

        ' Sort setting
        Me.setupListViewValue()
        Me._listViewAddressSort = New AwListViewSort(Me.listViewAddress, AwListViewSortType.Toggle)
        Me._listViewAddressSort.Sort(1, AwListViewColumnType.String)

        ' Any stored value other than "1" selects style 2.
        Dim radioStyleSetting As String = ini.GetValue(Application.ProductName, "AddressBookEntryStyle", "1")
        If radioStyleSetting = "1" Then
            Me.radioStyle1.Checked = True
        Else
            Me.radioStyle2.Checked = True
        End If

        setupControlStateForCurrentEdition()
    End Sub

    ''' <summary>
    ''' Saves the two visible column widths and the entry style, which Load reads back the next
    ''' time.
    ''' </summary>
    Private Sub FormAddressBook_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim ini As New AwIni()
        ini.WriteValue(Application.ProductName, "AddressBookCol1", Me.listViewAddress.Columns(1).Width.ToString)
        ini.WriteValue(Application.ProductName, "AddressBookCol2", Me.listViewAddress.Columns(2).Width.ToString)
        If Me.radioStyle1.Checked = True Then
            ini.WriteValue(Application.ProductName, "AddressBookEntryStyle", "1")
        Else
            ini.WriteValue(Application.ProductName, "AddressBookEntryStyle", "2")
        End If

        AppCommon.AddressBookForm = Nothing
    End Sub

#End Region

#Region " Class event methods (menu)"

    '------ File menu

    Private Sub menuFileImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileImport.Click
        import()
    End Sub

    Private Sub menuFileExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileExport.Click
        export()
    End Sub

    Private Sub menuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileClose.Click
        Me.Close()
    End Sub

    '------ Address menu

    Private Sub menuAddressAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressAdd.Click
        add()
    End Sub

    Private Sub menuAddressDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressDelete.Click
        delete()
    End Sub

    Private Sub menuAddressEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressEdit.Click
        edit()
    End Sub

    Private Sub menuAddressTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressTo.Click
        addListBoxItemsFromSelectedListViewItems(Me.listBoxTo)
    End Sub

    Private Sub menuAddressCc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressCc.Click
        addListBoxItemsFromSelectedListViewItems(Me.listBoxCc)
    End Sub

    Private Sub menuAddressBcc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressBcc.Click
        addListBoxItemsFromSelectedListViewItems(Me.listBoxBcc)
    End Sub

    ''' <summary>
    ''' Fills the target form's To, Cc and Bcc with the joined list box text. A new form is shown
    ''' before its fields are set, and an existing one is restored and activated first.
    ''' </summary>
    Private Sub menuAddressInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddressInput.Click
        If _targetForm Is Nothing Then
            _targetForm = New FormMailEdit()
            _targetForm.Show()

            _targetForm.To = getAddressesText(Me.listBoxTo)
            _targetForm.Cc = getAddressesText(Me.listBoxCc)
            _targetForm.Bcc = getAddressesText(Me.listBoxBcc)

        Else
            AwFormUtility.ActivateWithStateNormal(_targetForm)
            _targetForm.To = getAddressesText(Me.listBoxTo)
            _targetForm.Cc = getAddressesText(Me.listBoxCc)
            _targetForm.Bcc = getAddressesText(Me.listBoxBcc)
        End If

        ' Clearing the field makes the next Input create a new form unless EntryTargetForm is set
        ' again.
        _targetForm = Nothing
    End Sub

#End Region

#Region " Class event methods (toolBar)"

    Private Sub toolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles toolBar1.ButtonClick
        ' Repaints the toolbar before running a command that may open a dialog.
        Me.toolBar1.Update()
        ' Only indexes 0, 2, 3 and 4 run a command. A click on any other button does nothing.
        Select Case Me.toolBar1.Buttons.IndexOf(e.Button)
            Case 0
                menuAddressInput_Click(Nothing, Nothing)

            Case 2
                menuAddressAdd_Click(Nothing, Nothing)

            Case 3
                menuAddressDelete_Click(Nothing, Nothing)

            Case 4
                menuAddressEdit_Click(Nothing, Nothing)

        End Select
    End Sub

#End Region

#Region " Class event methods (listViewAddress)"

    Private Sub listViewAddress_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewAddress.DoubleClick
        ' The double-clicked selection goes to the list box of the checked radio button, and Bcc
        ' is used when neither To nor Cc is checked.
        If Me.radioTo.Checked = True Then
            buttonTo_Click(Nothing, Nothing)
        ElseIf Me.radioCc.Checked = True Then
            buttonCc_Click(Nothing, Nothing)
        Else
            buttonBcc_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub listViewAddress_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listViewAddress.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' The Delete key goes through the same toolbar branch as button 3, which ends in
            ' delete() and its confirmation prompt.
            Me.toolBar1_ButtonClick(Nothing, New System.Windows.Forms.ToolBarButtonClickEventArgs(Me.toolBar1.Buttons(3)))
        End If
    End Sub

    Private Sub listViewAddress_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles listViewAddress.ColumnClick
        ' Clicking a column sorts by it. The sorter was created with the Toggle type, and every
        ' column is compared as a string.
        Me._listViewAddressSort.Sort(e.Column, AwListViewColumnType.String)
    End Sub

#End Region

#Region " Class event methods (Button)"

    Private Sub buttonTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonTo.Click
        addListBoxItemsFromSelectedListViewItems(Me.listBoxTo)
    End Sub

    Private Sub buttonCc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCc.Click
        addListBoxItemsFromSelectedListViewItems(Me.listBoxCc)
    End Sub

    Private Sub buttonBcc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonBcc.Click
        addListBoxItemsFromSelectedListViewItems(Me.listBoxBcc)
    End Sub

#End Region

#Region " Class event methods (listBoxTo, listBoxCc, listBoxBcc)"

    Private Sub listBoxTo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listBoxTo.KeyDown
        If e.KeyCode = Keys.Delete Then
            deleteListBoxSelectedItems(Me.listBoxTo)
        End If
    End Sub

    Private Sub listBoxCc_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listBoxCc.KeyDown
        If e.KeyCode = Keys.Delete Then
            deleteListBoxSelectedItems(Me.listBoxCc)
        End If
    End Sub

    Private Sub listBoxBcc_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listBoxBcc.KeyDown
        If e.KeyCode = Keys.Delete Then
            deleteListBoxSelectedItems(Me.listBoxBcc)
        End If
    End Sub

    ''' <summary>
    ''' Clearing the selection when focus leaves means a later Delete key press acts only on items
    ''' selected again.
    ''' </summary>
    Private Sub listBoxTo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxTo.Leave
        Me.listBoxTo.SelectedItem = Nothing
    End Sub

    Private Sub listBoxCc_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxCc.Leave
        Me.listBoxCc.SelectedItem = Nothing
    End Sub

    Private Sub listBoxBcc_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles listBoxBcc.Leave
        Me.listBoxBcc.SelectedItem = Nothing
    End Sub

#End Region

End Class

End Namespace
