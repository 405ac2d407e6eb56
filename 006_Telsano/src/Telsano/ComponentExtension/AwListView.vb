Namespace Telsano.ComponentExtension
	''' <summary>
	''' Provides column sort type for AwListView.
	''' </summary>
	Public Enum AwListViewColumnType
		''' <summary>
		''' Passed with a column index to AwListViewSort.Sort from the message list.
		''' </summary>
		[String] = 0
		Numeric = 1
		DateTime = 2
		[Object] = 3
	End Enum

	''' <summary>
	''' Provides sort direction type for AwListView.
	''' </summary>
	Public Enum AwListViewSortType
		Ascending = 0
		Descending = 1
		Toggle = 2
		None = 3
	End Enum
End Namespace
