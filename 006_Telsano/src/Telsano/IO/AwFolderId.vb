Namespace Telsano.IO
	''' <summary>Provides the identifier of the Windows folder.</summary>
	Public Enum AwFolderId
		''' <summary>
		''' Values are sparse. Casting an unlisted integer compiles but matches no member.
		''' </summary>
		Desktop = 0
		Printers = 4
		MyDocuments = 5
		Favorites = 6
		Recent = 8
		SendTo = 9
		StartMenu = 11
		MyComputer = 17
		NetworkNeighborhood = 18
		Templates = 21
		MyPictures = 39
		NetAndDialUpConnections = 49
	End Enum
End Namespace
