Namespace ComponentExtension
''' <summary>
''' This class will help you sort a ListView
''' </summary>
Public Class AwListViewSort

#Region " Fields "

  ''' <summary>
  ''' Installs a Sorter as the ListView's ListViewItemSorter at construction. Sort then picks the
  ''' order, sorts, and redraws the header arrows.
  ''' </summary>
  Private _listView As ListView = Nothing
  Private _sorter As Sorter
  Private _sortType As AwListViewSortType = AwListViewSortType.Toggle

#End Region

#Region " Construtor "

  ''' <summary>
  ''' Constructs a new AwListViewSort instance with sort type is toggle
  ''' </summary>
  ''' <param name="listView">ListView that will be sort</param>
  Public Sub New(ByVal listView As ListView)
    MyBase.New()

    ' listView must not be Nothing, since its ListViewItemSorter is set straight away.
    Me._listView = listView

    ' Create a sort comparer
    Me._sorter = New Sorter(Me._sortType)

    ' Assign the comparer to the list view
    Me._listView.ListViewItemSorter = Me._sorter

  End Sub

  ''' <summary>
  ''' Constructs a new AwListViewSort instance with sort type
  ''' </summary>
  ''' <param name="listView">ListView that will be sort</param>
  ''' <param name="sortType">Sort type</param>
  Public Sub New( _
          ByVal listView As ListView, _
          ByVal sortType As AwListViewSortType _
          )
    MyBase.New()

    Me._listView = listView
    ' SortType affects only how later Sort calls choose the order.
    Me._sortType = sortType

    ' Create a sort comparer
    Me._sorter = New Sorter(Me._sortType)

    ' Assign the comparer to the list view
    Me._listView.ListViewItemSorter = Me._sorter

  End Sub

#End Region

#Region " Properties "

  ''' <summary>
  ''' Gets a ListView
  ''' </summary>
  Public ReadOnly Property ListView() As ListView
    Get
      Return Me._listView
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets a sort type
  ''' </summary>
  Public Property SortType() As AwListViewSortType
    Get
      Return Me._sortType
    End Get
    Set(ByVal Value As AwListViewSortType)
      ' Takes effect at the next Sort. The current order is left as it is.
      Me._sortType = Value
    End Set
  End Property

  ''' <summary>
  ''' Gets a current column index
  ''' </summary>
  Public ReadOnly Property ColumnIndex() As Integer
    Get
      Return Me._sorter.ColumnIndex
    End Get
  End Property

  ''' <summary>
  ''' Gets a current sort order
  ''' </summary>
  Public ReadOnly Property SortOrder() As SortOrder
    Get
      Return Me._sorter.SortOrder
    End Get
  End Property

#End Region

#Region " Methods "

  ' Summary:
  '  Will sort the ListView on the given column
  Public Sub Sort(ByVal columnIndex As Integer)

    ' Use column index to sort ListView
    ' This will sort numeric as string
    Me.Sort(columnIndex, AwListViewColumnType.Object)

  End Sub

  ' Summary:
  '  Will sort the ListView on the given column with the given column type
  Public Sub Sort( _
          ByVal columnIndex As Integer, _
          ByVal columnType As AwListViewColumnType _
          )
    ' In Toggle mode the same column flips the order. A new column, or a previous order of None,
    ' starts ascending. The initial column index is -1, so the first Sort is always ascending.
    Dim order As SortOrder = Me._sorter.SortOrder

    Select Case Me._sortType
      Case AwListViewSortType.Ascending
        order = SortOrder.Ascending
        Exit Select

      Case AwListViewSortType.Descending
        order = SortOrder.Descending
        Exit Select

      Case AwListViewSortType.Toggle

        If Me._sorter.ColumnIndex = columnIndex Then

          Select Case order
            Case SortOrder.Ascending
              order = SortOrder.Descending

            Case SortOrder.Descending
              order = SortOrder.Ascending

            Case Else
              order = SortOrder.Ascending

          End Select

        Else            ' Sort column is changed
          order = SortOrder.Ascending

        End If

      ' With None, Compare returns 0 for every pair, and the header shows no arrow.
      Case AwListViewSortType.None
        order = SortOrder.None

    End Select

    ' Set comparer for sort
    Me._sorter.SortOrder = order
    ' All three values are set before ListView.Sort because the comparer reads them during the
    ' sort.
    Me._sorter.ColumnIndex = columnIndex
    Me._sorter.ColumnType = columnType

    ' Sort with ListViewItemSorter
    Me._listView.Sort()

    ' Arrows are drawn from the Sorter's state after sorting, so the header matches the order just
    ' applied.
    setupHeaderState()

  End Sub

  ' Summary:
  '  Create icon of sort type for column use initialize from the passed argument
  Private Sub setupHeaderState()

    Dim hwndHeader As IntPtr = Win32.ListView_GetHeader(Me._listView.Handle)
    Dim hdi As New Win32.HDITEM

    For i As Integer = 0 To Me._listView.Columns.Count - 1

      ' Get current status
      hdi.mask = Win32.HDI_FORMAT
      ' The format is read first so that only the two sort bits change, keeping alignment and
      ' other flags. HDI_FORMAT limits both the get and the set to fmt.
      Win32.Header_GetItem(hwndHeader, i, hdi)

      If i = Me._sorter.ColumnIndex Then
        If Me._sorter.SortOrder = SortOrder.Ascending Then
          hdi.fmt = (hdi.fmt And Not Win32.HDF_SORTDOWN) Or Win32.HDF_SORTUP
        ElseIf Me._sorter.SortOrder = SortOrder.Descending Then
          hdi.fmt = (hdi.fmt And Not Win32.HDF_SORTUP) Or Win32.HDF_SORTDOWN
        Else
          hdi.fmt = hdi.fmt And Not Win32.HDF_SORTUP And Not Win32.HDF_SORTDOWN
        End If

      Else
        ' Every other column loses both arrows.
        hdi.fmt = hdi.fmt And Not Win32.HDF_SORTUP And Not Win32.HDF_SORTDOWN
      End If

      ' Set new header
      Call Win32.Header_SetItem(hwndHeader, i, hdi)

    Next

  End Sub

#End Region

#Region " Win32 Class "

  Private Class Win32

#Region " Constructor "
    Public Sub New()
      MyBase.New()
    End Sub
#End Region

#Region " HDITEM Structure "
    Public Structure HDITEM
      Public mask As Integer
      Public cxy As Integer
      Public pszText As String
      Public hbm As IntPtr
      Public cchTextMax As Integer
      Public fmt As Integer
      Public lParam As IntPtr
    End Structure

#End Region

#Region " Constant "

    Public Const HDI_FORMAT As Integer = &H4

    Public Const HDF_SORTUP As Integer = &H400
    Public Const HDF_SORTDOWN As Integer = &H200

    Public Const LVM_FIRST As Integer = &H1000
    Public Const HDM_FIRST As Integer = &H1200

    Public Const LVM_GETHEADER As Integer = LVM_FIRST + 31

    Public Const HDM_GETITEMA As Integer = HDM_FIRST + 3
    Public Const HDM_GETITEMW As Integer = HDM_FIRST + 11
    Public Const HDM_SETITEMA As Integer = HDM_FIRST + 4
    Public Const HDM_SETITEMW As Integer = HDM_FIRST + 12

    ''' <summary>
    ''' The ANSI messages are used. Under the HDI_FORMAT mask only fmt is transferred, so the text
    ''' field is not involved.
    ''' </summary>
    Public Const HDM_GETITEM As Integer = HDM_GETITEMA
    Public Const HDM_SETITEM As Integer = HDM_SETITEMA

#End Region

#Region " Api functions "

    Private Declare Function apiSendMessage Lib "user32.dll" Alias "SendMessage" _
                (ByVal hWnd As IntPtr, _
                ByVal Msg As Integer, _
                ByVal wParam As Integer, _
                ByVal lParam As IntPtr) As IntPtr

    ''' <summary>
    ''' ByRef lets the HDITEM be marshalled to the header and back, which Header_GetItem needs.
    ''' </summary>
    Private Declare Function apiSendMessage Lib "user32.dll" Alias "SendMessage" _
                (ByVal hWnd As IntPtr, _
                ByVal Msg As Integer, _
                ByVal wParam As Integer, _
                ByRef lParam As HDITEM) As Boolean

#End Region

#Region " Methods "

    Public Shared Function Header_GetItem( _
                ByVal hwnd As IntPtr, _
                ByVal index As Integer, _
                ByRef hdi As HDITEM) As Boolean

      Return apiSendMessage(hwnd, HDM_GETITEM, index, hdi)

    End Function

    ''' <summary>
    ''' hdi is passed ByVal, so anything the call writes into it is not returned to the caller.
    ''' </summary>
    Public Shared Function Header_SetItem( _
                ByVal hwnd As IntPtr, _
                ByVal index As Integer, _
                ByVal hdi As HDITEM) As Boolean

      Return apiSendMessage(hwnd, HDM_SETITEM, index, hdi)

    End Function

    ' Retrieves the ListView Header handle
    Public Shared Function ListView_GetHeader(ByVal hwnd As IntPtr) As IntPtr
      'LVM_GETHEADER

      Return apiSendMessage(hwnd, LVM_GETHEADER, 0, IntPtr.Zero)

    End Function

#End Region

  End Class

#End Region

#Region " Sorter "
  Private Class Sorter
    Implements System.Collections.IComparer

#Region " Fields "

    ''' <summary>
    ''' Culture-aware and case-insensitive, so "abc" and "ABC" compare equal. Digits compare as
    ''' text, so "10" sorts before "9".
    ''' </summary>
    Private _comparer As New System.Collections.CaseInsensitiveComparer

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Constructor for Sorter
    ''' </summary>
    Public Sub New(ByVal sortType As AwListViewSortType)
      Me._sortType = sortType
    End Sub

#End Region

#Region " Properties "

    Private _sortType As AwListViewSortType = AwListViewSortType.Toggle

    ''' <summary>
    ''' -1 means no column has been sorted yet.
    ''' </summary>
    Private _columnIndex As Integer = -1
    Private _columnType As AwListViewColumnType = AwListViewColumnType.Object
    Private _sortOrder As SortOrder = SortOrder.Ascending

    ''' <summary>
    ''' Get or set a column type
    ''' </summary>
    Public Property ColumnType() As AwListViewColumnType
      Get
        Return Me._columnType
      End Get
      Set(ByVal Value As AwListViewColumnType)
        Me._columnType = Value
      End Set
    End Property

    ''' <summary>
    ''' Get or set a column index
    ''' </summary>
    Public Property ColumnIndex() As Integer
      Get
        Return Me._columnIndex
      End Get
      Set(ByVal Value As Integer)
        Me._columnIndex = Value
      End Set
    End Property

    ''' <summary>
    ''' Get or set a sort order
    ''' </summary>
    Public Property SortOrder() As SortOrder
      Get
        Return Me._sortOrder
      End Get
      Set(ByVal Value As SortOrder)
        Me._sortOrder = Value
      End Set
    End Property

#End Region

    ' This method is inherited from the IComparer interface.  
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
              Implements IComparer.Compare
      ' A parse failure or a missing subitem makes the pair equal (0), so no exception escapes
      ' ListView.Sort.
      Dim result As Integer = 0
      Dim itemX As ListViewItem = DirectCast(x, ListViewItem)
      Dim itemY As ListViewItem = DirectCast(y, ListViewItem)

      Try
        Select Case Me._columnType
          ' Case-sensitive, unlike the Object branch.
          Case AwListViewColumnType.String    'String sort
            result = String.Compare( _
                      itemX.SubItems.Item(Me._columnIndex).Text, _
                      itemY.SubItems.Item(Me._columnIndex).Text)
            Exit Select

          Case AwListViewColumnType.Numeric   ' Sort numeric
            Dim dblValue As Double
            ' Only the sign of the difference is kept. Example: 2.5 and 10 give -7.5, so the
            ' result is -1. Parsing uses the current culture.
            dblValue = Double.Parse(itemX.SubItems.Item(Me._columnIndex).Text) - _
                    Double.Parse(itemY.SubItems.Item(Me._columnIndex).Text)
            If dblValue > 0 Then
              result = 1
            ElseIf dblValue < 0 Then
              result = -1
            Else
              result = 0
            End If
            Exit Select

          Case AwListViewColumnType.DateTime  'DateTime Sort
            result = DateTime.Compare( _
                    DateTime.Parse(itemX.SubItems.Item(Me._columnIndex).Text), _
                    DateTime.Parse(itemY.SubItems.Item(Me._columnIndex).Text))
            Exit Select


          Case AwListViewColumnType.Object    'Unkown object, use default comparer to sort
            result = _comparer.Compare( _
                    itemX.SubItems.Item(Me._columnIndex).Text, _
                    itemY.SubItems.Item(Me._columnIndex).Text)
            Exit Select

        End Select

      Catch
        result = 0
      End Try

      ' Descending negates the result. None makes every pair equal.
      If Me._sortOrder = SortOrder.Ascending Then
        Return result
      ElseIf Me._sortOrder = SortOrder.Descending Then
        Return -result
      Else
        Return 0
      End If

    End Function

  End Class

#End Region

End Class
End Namespace
