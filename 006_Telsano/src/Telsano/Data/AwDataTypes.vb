Namespace Telsano.Data
	''' <summary>Provides the data state.</summary>
	Public Enum AwDataState
		''' <summary>
		''' Modified is 0, so an unset AwDataState reads as Modified, not Unchanged.
		''' </summary>
		Modified = 0
		Unchanged = 1
	End Enum

	''' <summary>Provides the type of DeleteRow result.</summary>
	Public Enum AwDeleteRowResult
		''' <summary>
		''' An unset AwDeleteRowResult reads as ConflictSrcModified, not Failed.
		''' </summary>
		ConflictSrcModified = 0
		Succeeded = 1
		Failed = 2
	End Enum

	''' <summary>Provides the Navigate result of the AwDbData.</summary>
	Public Enum AwNavigateResult
		Completed = 0
		Uncompleted = 1
	End Enum

	''' <summary>Provides the Navigate type of the AwDbData.</summary>
	Public Enum AwNavigateType
		Move = 0
		MoveFirst = 1
		MovePrevious = 2
		MoveNext = 3
		MoveLast = 4
		Add = 5
		Delete = 6
		Update = 7
		Sort = 8
		Search = 9
		ClearSearch = 10
		CancelEdit = 11
		MoveByListBox = 12
		UpdateCurrentRow = 13
	End Enum

	''' <summary>Provides the type of RefreshRow result.</summary>
	Public Enum AwRefreshRowResult
		''' <summary>
		''' An unset AwRefreshRowResult reads as SrcDeleted.
		''' </summary>
		SrcDeleted = 0
		Succeeded = 1
		Failed = 2
	End Enum

	''' <summary>Provides the row state.</summary>
	Public Enum AwRowState
		''' <summary>
		''' Values differ from AwSrcRowState, where Deleted is also 1 but Modified is 2. Convert by
		''' name, not by number.
		''' </summary>
		Added = 0
		Deleted = 1
		Detached = 2
		Modified = 3
		Unchanged = 4
		Failed = 5
	End Enum

	''' <summary>Provides the row state of the source row.</summary>
	Public Enum AwSrcRowState
		NotAdded = 0
		Deleted = 1
		Modified = 2
		Unchanged = 3
		Failed = 4
	End Enum

	''' <summary>Provides the type of UpdateRow result.</summary>
	Public Enum AwUpdateRowResult
		''' <summary>
		''' An unset AwUpdateRowResult reads as ConflictSrcDeleted, not Succeeded.
		''' </summary>
		ConflictSrcDeleted = 0
		ConflictSrcModified = 1
		Succeeded = 2
		Unchanged = 3
		Failed = 4
	End Enum
End Namespace
