' Lets a WinForms ListView be sorted by any column and shows the matching up or down arrow in that
' column's header. The outer class installs a private Sorter as the list's ListViewItemSorter.
' Each Sort call works out the new order from the chosen AwListViewSortType, writes column, column
' type and order into that shared Sorter, makes the ListView re-sort (which calls Sorter.Compare),
' and then repaints the header arrows. The arrows come from reading and rewriting each header
' item's format flags through the nested Win32 SendMessage wrappers.
Imports System.Runtime.InteropServices

Namespace Telsano.ComponentExtension

	''' <summary>
	''' ListView拡張クラス
	''' </summary>
	''' <remarks>ListViewの指定されたコラムをソートする機能を提供します</remarks>
	Public Class AwListViewSort

		''' <summary>
		''' デフォルトコンストラクタ
		''' </summary>
		''' <remarks>ソート条件を指定しないため、 AwListViewSortType.Toggle が採用されます</remarks>
		Public Sub New(ByVal listView As ListView)
			_listView = listView

			' _sortType still holds its field default of Toggle here, so the sorter starts with
			' column index -1 and Ascending order.
			_sorter = New Sorter(_sortType)

			' From here the ListView orders its items through Sorter.Compare; later Sort calls
			' only change the sorter's column, type and order and then ask the list to re-sort.
			_listView.ListViewItemSorter = _sorter
		End Sub


		''' <summary>
		''' オーバーロード・コンストラクタ
		''' </summary>
		Public Sub New(ByVal listView As ListView, ByVal sortType As AwListViewSortType)
			_listView = listView
			_sortType = sortType

			_sorter = New Sorter(_sortType)

			_listView.ListViewItemSorter = _sorter
		End Sub

		''' <summary>
		''' このソートルールが適用されているListViewを取得します
		''' </summary>
		Public ReadOnly Property ListView() As ListView
			Get
				Return _listView
			End Get
		End Property

		''' <summary>
		''' ソート条件をセット、ゲットします
		''' </summary>
		Public Property SortType() As AwListViewSortType
			Get
				Return _sortType
			End Get
			Set(ByVal Value As AwListViewSortType)
				' Changing the type affects only how the next Sort call picks the order; the
				' current order and header arrows stay as they are until Sort runs again.
				_sortType = Value
			End Set
		End Property

		''' <summary>
		''' 現在のソート対象となっているカラムのインデックスを取得します
		''' </summary>
		Public ReadOnly Property ColumnIndex() As Int32
			Get
				' Stays -1 until the first Sort call.
				Return _sorter.ColumnIndex
			End Get
		End Property

		''' <summary>
		''' 現在のソート順を取得します
		''' </summary>
		Public ReadOnly Property SortOrder() As SortOrder
			Get
				Return _sorter.SortOrder
			End Get
		End Property


		''' <summary>
		''' 指定したインデックスを持つカラムをこのセッティングにしたがってソートします
		''' </summary>
		''' <param name="columnIndex">対象となるカラムのインデックス</param>
		Public Sub Sort(ByVal columnIndex As Int32)
			' Object compares the cell texts without regard to case.
			Sort(columnIndex, AwListViewColumnType.Object)
		End Sub
		Public Sub Sort(ByVal columnIndex As Int32, ByVal columnType As AwListViewColumnType)
			' The current order matters only to Toggle; the other sort types overwrite it.
			Dim order As SortOrder = _sorter.SortOrder

			Select Case _sortType
				Case AwListViewSortType.Ascending
					order = Windows.Forms.SortOrder.Ascending
				Case AwListViewSortType.Descending
					order = Windows.Forms.SortOrder.Descending
				Case AwListViewSortType.Toggle
					' Example: the first Sort(2) finds index -1, not 2, and gives Ascending; a
					' second Sort(2) gives Descending; a third gives Ascending; then Sort(0)
					' starts over at Ascending.
					If _sorter.ColumnIndex = columnIndex Then
						Select Case order
							Case Windows.Forms.SortOrder.Ascending
								order = Windows.Forms.SortOrder.Descending
							Case Windows.Forms.SortOrder.Descending
								order = Windows.Forms.SortOrder.Ascending
							Case Else
								order = Windows.Forms.SortOrder.Ascending
						End Select
					Else
						order = Windows.Forms.SortOrder.Ascending
					End If
				Case AwListViewSortType.None
					' With None, Compare returns 0 for every pair and the header loses all sort
					' arrows.
					order = Windows.Forms.SortOrder.None
			End Select

			' All three sorter values must be set before _listView.Sort(), because Compare reads
			' them while the list is re-sorted.
			_sorter.SortOrder = order
			_sorter.ColumnIndex = columnIndex
			_sorter.ColumnType = columnType

			_listView.Sort()

			' Runs after the sort so that the arrows reflect the sorter's new column and order.
			setupHeaderState()
		End Sub

#Region "ソートアイコンの世話"

		''' <summary>
		''' Visits every column header and gives only the sorted column an arrow that matches the
		''' sorter's order; every other header loses both arrow flags.
		''' </summary>
		Private Sub setupHeaderState()
			' Reading Handle creates the ListView's window if it does not exist yet.
			Dim hwndHeader As IntPtr = Win32.ListView_GetHeader(_listView.Handle)

			Dim hdi As New Win32.HDITEM()

			For iItem As Int32 = 0 To _listView.Columns.Count - 1 Step 1
				' The mask is set before each read so that Header_GetItem fetches, and
				' Header_SetItem writes back, only the format field.
				hdi.mask = Win32.HDI_FORMAT

				' ** SortOrderがAscedingならHDF_SORTUP、
				' ** DescedingならHDF_SORTDOWNをセットしてあとはフラグを除去
				Win32.Header_GetItem(hwndHeader, iItem, hdi)

				If iItem = _sorter.ColumnIndex Then
					If _sorter.SortOrder = Windows.Forms.SortOrder.Ascending Then
						' &HFFFFFDFF clears the &H200 bit (HDF_SORTDOWN) before the up flag is
						' added, so a column that switches direction never carries both arrows.
						hdi.fmt = (hdi.fmt And &HFFFFFDFF) Or Win32.HDF_SORTUP
					ElseIf _sorter.SortOrder = Windows.Forms.SortOrder.Descending Then ' ** Descending
						hdi.fmt = (hdi.fmt And &HFFFFFBFF) Or Win32.HDF_SORTDOWN
					Else
						hdi.fmt = hdi.fmt And &HFFFFFBFF And &HFFFFFDFF
					End If
				Else
					' The two masks together clear both arrow bits and keep every other format
					' bit, such as text alignment.
					hdi.fmt = hdi.fmt And &HFFFFFBFF And &HFFFFFDFF
				End If

				Win32.Header_SetItem(hwndHeader, iItem, hdi)
			Next iItem
		End Sub

		''' <summary>
		''' Thin wrappers over SendMessage for the ListView and header-control messages that
		''' setupHeaderState needs.
		''' </summary>
		Private Class Win32

			Public Const HDI_FORMAT As Int32 = &H4
			Public Const HDF_SORTUP As Int32 = &H400
			Public Const HDF_SORTDOWN As Int32 = &H200

			Public Const LVM_FIRST As Int32 = &H1000
			Public Const HDM_FIRST As Int32 = &H1200

			Public Const LVM_GETHEADER As Int32 = (LVM_FIRST + 31)

			Public Const HDM_GETITEMA As Int32 = (HDM_FIRST + 3)
			Public Const HDM_GETITEMW As Int32 = (HDM_FIRST + 11)
			Public Const HDM_SETITEMA As Int32 = (HDM_FIRST + 4)
			Public Const HDM_SETITEMW As Int32 = (HDM_FIRST + 12)
			''' <summary>
			''' The ANSI message variants are chosen to match CharSet.Ansi on the SendMessage
			''' declarations below.
			''' </summary>
			Public Const HDM_GETITEM As Int32 = HDM_GETITEMA
			Public Const HDM_SETITEM As Int32 = HDM_SETITEMA

			''' <summary>
			''' Passed to SendMessage by reference, so its field order and sizes must follow the
			''' native header item layout; reordering or removing a field would make the control
			''' read the wrong memory.
			''' </summary>
			Public Structure HDITEM
				Public mask As Int32
				Public cxy As Int32
				Public pszText As String ' LPTSTR
				Public hbm As IntPtr ' HBITMAP MSDN says not used, but size does matter
				Public cchTextMax As Int32
				Public fmt As Int32
				Public lParam As IntPtr ' LPARAM (application use)
			End Structure

			''' <summary>
			''' Returns the raw result; ListView_GetHeader uses it as the header control's window
			''' handle.
			''' </summary>
			<DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Ansi)>
			Private Shared Function apiSendMessage(ByVal hWnd As IntPtr,
																	ByVal Msg As Int32,
																	ByVal wParam As Int32,
																	ByVal lParam As IntPtr
																	) As IntPtr
			End Function

			''' <summary>
			''' The structure goes by reference, so on HDM_GETITEM the control writes the requested
			''' fields back into the caller's HDITEM.
			''' </summary>
			<DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Ansi)>
			Private Shared Function apiSendMessage(ByVal hWnd As IntPtr,
																	ByVal Msg As Int32,
																	ByVal wParam As Int32,
																	ByRef lParam As HDITEM
																	) As Boolean
			End Function

			Public Shared Function Header_GetItem(ByVal hwnd As IntPtr, ByVal index As Int32, ByRef hdi As HDITEM) As Boolean
				Return apiSendMessage(hwnd, HDM_GETITEM, index, hdi)
			End Function

			Public Shared Function Header_SetItem(ByVal hwnd As IntPtr, ByVal index As Int32, ByVal hdi As HDITEM) As Boolean
				Return apiSendMessage(hwnd, HDM_SETITEM, index, hdi)
			End Function

			''' <summary>
			''' Asks the ListView for its child header control, whose items carry the sort arrows.
			''' </summary>
			Public Shared Function ListView_GetHeader(ByVal hwnd As IntPtr) As IntPtr
				Return apiSendMessage(hwnd, LVM_GETHEADER, 0, IntPtr.Zero)
			End Function

		End Class

#End Region

#Region "Sorterクラス定義"
		''' <summary>
		''' ListViewItemCollectionのならべ変えを実装するクラスです
		''' </summary>
		Private Class Sorter
			Implements IComparer

			Public Sub New(ByVal sortType As AwListViewSortType)
				_sortType = sortType
			End Sub

			Private _sortType As AwListViewSortType = AwListViewSortType.Toggle
			''' <summary>
			''' -1 means that no column has been chosen yet.
			''' </summary>
			Private _columnIndex As Int32 = -1
			Private _columnType As AwListViewColumnType = AwListViewColumnType.Object
			Private _sortOrder As System.Windows.Forms.SortOrder = System.Windows.Forms.SortOrder.Ascending
			''' <summary>
			''' Used for the Object column type; it compares strings without regard to case under
			''' the current culture.
			''' </summary>
			Private _comparer As New Collections.CaseInsensitiveComparer()

			Public Property ColumnType() As AwListViewColumnType
				Get
					Return _columnType
				End Get
				Set(ByVal Value As AwListViewColumnType)
					_columnType = Value
				End Set
			End Property

			Public Property ColumnIndex() As Int32
				Get
					Return _columnIndex
				End Get
				Set(ByVal Value As Int32)
					_columnIndex = Value
				End Set
			End Property

			Public Property SortOrder() As System.Windows.Forms.SortOrder
				Get
					Return _sortOrder
				End Get
				Set(ByVal Value As System.Windows.Forms.SortOrder)
					_sortOrder = Value
				End Set
			End Property

			''' <summary>
			''' Compares the cells at _columnIndex in two items by the chosen column type, then
			''' applies the direction: Ascending keeps the result, Descending negates it, and None
			''' makes every pair equal.
			''' </summary>
			Public Function Compare(ByVal x As Object, ByVal y As Object) As Int32 Implements IComparer.Compare
				Dim rtn As Int32 = 0
				' The ListView passes its own items here, so both arguments are ListViewItem.
				Dim itemX As System.Windows.Forms.ListViewItem = CType(x, System.Windows.Forms.ListViewItem)
				Dim itemY As System.Windows.Forms.ListViewItem = CType(y, System.Windows.Forms.ListViewItem)

				Try
					Select Case _columnType
						Case AwListViewColumnType.String
							' Culture-aware and case-sensitive, unlike the Object branch.
							rtn = String.Compare(itemX.SubItems(_columnIndex).Text, itemY.SubItems(_columnIndex).Text)
						Case AwListViewColumnType.Numeric
							' Compares by value rather than by text: "10" against "9" gives ad =
							' 1, so rtn = 1, whereas a string comparison would put "10" first.
							Dim ad As Double = Double.Parse(itemX.SubItems(_columnIndex).Text) - Double.Parse(itemY.SubItems(_columnIndex).Text)
							If 0 < ad Then
								rtn = 1
							ElseIf ad < 0 Then
								rtn = -1
							Else
								rtn = 0
							End If
						Case AwListViewColumnType.DateTime
							' Both cells are parsed under the current culture's date formats.
							rtn = Date.Compare(DateTime.Parse(itemX.SubItems(_columnIndex).Text), DateTime.Parse(itemY.SubItems(_columnIndex).Text))
						Case AwListViewColumnType.Object ' ** Default is Object
							rtn = _comparer.Compare(itemX.SubItems(_columnIndex).Text, itemY.SubItems(_columnIndex).Text)
					End Select
				Catch ex As Exception
					' Any failure counts as equal, for example an empty or non-numeric cell in a
					' Numeric column, a missing subitem, or index -1 before the first Sort; such
					' items stay wherever the sort leaves them.
					rtn = 0
				End Try

				If _sortOrder = System.Windows.Forms.SortOrder.Ascending Then
					Return rtn
				ElseIf _sortOrder = System.Windows.Forms.SortOrder.Descending Then
					Return -rtn
				Else
					Return 0
				End If
			End Function
		End Class
#End Region


		''' <summary>
		''' The list handed to the constructor; every Sort call re-sorts it and rewrites its header.
		''' </summary>
		Private _listView As ListView = Nothing

		''' <summary>
		''' Created once per instance and shared with the ListView as its item sorter.
		''' </summary>
		Private _sorter As Sorter

		''' <summary>
		''' Read only by Sort; changing it never touches the sorter's current order.
		''' </summary>
		Private _sortType As AwListViewSortType = AwListViewSortType.Toggle
	End Class

End Namespace
