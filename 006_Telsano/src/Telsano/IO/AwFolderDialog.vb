' Wraps the shell's folder browser (SHBrowseForFolder) so a Windows Forms caller can pick a
' file-system directory. ShowDialog resolves the root item from StartLocation and combines the
' style flags. It then hands the shell a BROWSEINFO carrying a callback delegate, and converts the
' returned item ID list to the path that SelectedDirectory exposes. The callback runs once the
' dialog window exists and applies Title and InitialDirectory to it, so both must be set before
' ShowDialog. Every item ID list the shell returns is released through the shell allocator from
' SHGetMalloc, and GetDirectory sets the three inputs, shows the dialog and returns the path or an
' empty string in one call.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security.Permissions

Namespace Telsano.IO
Public Class AwFolderDialog
    ''' <summary>
    ''' Signature of the shell's browse callback: the shell calls it through a function pointer with
    ''' the dialog window handle, a message code and two message-dependent values.
    ''' </summary>
    Private Delegate Function BFFCALLBACK(ByVal hwnd As IntPtr, ByVal uMsg As Integer, ByVal lParam As Integer, _
        ByVal lpData As Integer) As Integer

    Const MAX_PATH As Integer = 260
    Const WM_USER As Integer = &H400
    Const BFFM_INITIALIZED As Integer = 1
    ''' <summary>
    ''' Message sent to the browse dialog to preselect a folder; with a nonzero wParam its lParam is
    ''' an ANSI path string, which is how the callback uses it.
    ''' </summary>
    Const BFFM_SETSELECTIONA As Integer = WM_USER + 102

    ' BffStyles enumerates API constants to control the modality and presentation
    ' of the directory display in the dialog.
    <Flags()> _
    Private Enum BffStyles As Integer
        RestrictToFilesystem = &H1
        RestrictToDomain = &H2
        RestrictToSubfolders = &H8
        ShowTextBox = &H10
        ValidateSelection = &H20
        NewDialogStyle = &H40
        BrowseForComputer = &H1000
        BrowseForPrinter = &H2000
        BrowseForEverything = &H4000
    End Enum

    ' IMalloc demacrates the OLE API for accessing the system heap.
    ' It is recommended by Microsoft to use the system heap whenever using a
    ' Windows API that does dynamic allocations with LPITEMIDLIST or LPSTR.
    <ComImport(), Guid("00000002-0000-0000-C000-000000000046"), _
     InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Private Interface IMalloc
        ''' <summary>
        ''' PreserveSig keeps each raw return value instead of turning failure codes into
        ''' exceptions; of these methods ShowDialog calls only Free, to release item ID lists.
        ''' </summary>
        <PreserveSig()> _
        Function Alloc(<[In]()> ByVal cb As Integer) As IntPtr

        <PreserveSig()> _
        Function Realloc(<[In]()> ByVal pv As IntPtr, <[In]()> ByVal cb As Integer) As IntPtr

        <PreserveSig()> _
        Sub Free(<[In]()> ByVal pv As IntPtr)

        <PreserveSig()> _
        Function GetSize(<[In]()> ByVal pv As IntPtr) As Integer

        <PreserveSig()> _
        Function DidAlloc(ByVal pv As IntPtr) As Integer

        <PreserveSig()> _
        Sub HeapMinimize()
    End Interface

    ' BROWSEINFO as implemented in the Win32 API is the main structure that SHBrowseForFolder
    ' uses to pass configuration information and receive results.
    <StructLayout(LayoutKind.Sequential, Pack:=8)> _
    Private Structure BROWSEINFO
        ''' <summary>
        ''' Field order and types mirror the native BROWSEINFO layout, because the structure is
        ''' passed by reference to SHBrowseForFolder; reordering or retyping a field misaligns every
        ''' later one.
        ''' </summary>
        Public hwndOwner As IntPtr
        Public pidlRoot As IntPtr
        ''' <summary>
        ''' Points at a caller-allocated buffer of MAX_PATH bytes, into which the shell writes the
        ''' selected item's display name.
        ''' </summary>
        Public pszDisplayName As IntPtr
        ''' <summary>
        ''' Marshalled as ANSI to match the Ansi CharSet of the SHBrowseForFolder import; ShowDialog
        ''' puts DescriptionText here, the text shown above the tree, not the window caption.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public lpszTitle As String
        Public ulFlags As Integer
        ''' <summary>
        ''' Marshalled as a native function pointer, so the delegate object has to stay alive for as
        ''' long as SHBrowseForFolder runs and may call back.
        ''' </summary>
        <MarshalAs(UnmanagedType.FunctionPtr)> Public lpfn As BFFCALLBACK
        Public lParam As IntPtr
        Public iImage As Integer
    End Structure

    ' Configuration options also need a C-style mapping to involve the Win32 API.

    Private _publicOptions As Integer = _
                    CInt(BffStyles.RestrictToFilesystem Or BffStyles.RestrictToDomain)
    ''' <summary>
    ''' _publicOptions holds the filesystem and domain restrictions and is the set setOptionField
    ''' changes, while _privateOptions holds NewDialogStyle, which ShowDialog may drop per call; the
    ''' defaults combine to &amp;H1 Or &amp;H2 Or &amp;H40 = &amp;H43.
    ''' </summary>
    Private _privateOptions As Integer = CInt(BffStyles.NewDialogStyle)

    ''' <summary>
    ''' Cast to Integer and passed to SHGetSpecialFolderLocation as the folder identifier, so it
    ''' decides the root of the tree the user can browse.
    ''' </summary>
    Private _startLocation As AwFolderId = AwFolderId.Desktop

    Private _title As String = String.Empty
    Private _descriptionText As String = String.Empty
    Private _initialDirectory As String = String.Empty
    ''' <summary>
    ''' Set only after a successful selection; a cancelled dialog leaves the previous value in
    ''' place.
    ''' </summary>
    Private _selectedDirectory As String = String.Empty

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    Public Property DescriptionText() As String
        Get
            Return _descriptionText
        End Get
        Set(ByVal Value As String)
            _descriptionText = Value
        End Set
    End Property

    Public Property InitialDirectory() As String
        Get
            Return _initialDirectory
        End Get
        Set(ByVal Value As String)
            _initialDirectory = Value
        End Set
    End Property

    Public ReadOnly Property SelectedDirectory() As String
        Get
            Return _selectedDirectory
        End Get
    End Property

    Public Property StartLocation() As AwFolderId
        Get
            Return _startLocation
        End Get
        Set(ByVal Value As AwFolderId)
            ' A code access security demand: a caller up the stack lacking UIPermission for all
            ' windows gets a SecurityException, and the start location is left unchanged.
            Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
            permission.Demand()
            _startLocation = Value
        End Set
    End Property

    Public Function ShowDialog() As DialogResult
        ' Passing Nothing makes the overload below fall back to the thread's active window as the
        ' owner.
        Return ShowDialog(Nothing)
    End Function

    Public Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
        Dim hWnd As IntPtr
        Dim rootLocation As IntPtr = IntPtr.Zero
        Dim browseCallback As BFFCALLBACK
        Dim retVal As IntPtr

        If Not owner Is Nothing Then
            hWnd = owner.Handle
        Else
            ' GetActiveWindow gives the calling thread's active window, or zero if it has none, in
            ' which case the dialog is shown without an owner.
            hWnd = apiGetActiveWindow()
        End If

        ' The HRESULT is ignored and failure shows as rootLocation staying zero; this Cancel
        ' return comes before the Try, so the Finally never frees a zero root pointer.
        apiSHGetSpecialFolderLocation(hWnd, CInt(_startLocation), rootLocation)
        If rootLocation.Equals(IntPtr.Zero) Then
            Return DialogResult.Cancel
        End If

        ' Aggregate enumed flags to a Win-enabled power primitive (eek, an int)
        Dim options As Integer = _publicOptions Or _privateOptions

        ' One pitfall to be cognizant of is that BffStyles.NewDialogStyle option
        ' requires a call to OleInitialize(); drop it when the thread is an MTA.
        If CBool(options And BffStyles.NewDialogStyle) AndAlso _
            System.Threading.ApartmentState.MTA = Application.OleRequired() Then
            ' Clears only that bit: on an MTA thread the default &H43 becomes &H3.
            ' Application.OleRequired also initializes OLE on the calling thread as a side effect.
            options = options And (Not BffStyles.NewDialogStyle)
        End If

        retVal = IntPtr.Zero

        Try
            Dim info As New BROWSEINFO
            ' The display-name buffer is freed right after the browse call, because the path is
            ' read from the returned item ID list, not from this buffer.
            Dim pszPathname As IntPtr = Marshal.AllocHGlobal(MAX_PATH)

            ' Initialize callback delegate
            browseCallback = New BFFCALLBACK(AddressOf callback)

            ' Initialize BROWSEINFO UDT
            info.hwndOwner = hWnd
            ' The root item ID list limits browsing to that folder and its descendants; it is
            ' still owned here and is freed in the Finally.
            info.pidlRoot = rootLocation
            info.pszDisplayName = pszPathname
            info.lpszTitle = _descriptionText
            info.ulFlags = options
            info.lpfn = browseCallback
            info.lParam = IntPtr.Zero
            info.iImage = 0

            ' Blocks until the user closes the dialog and returns a new item ID list for the
            ' selection, or zero when the user cancels.
            retVal = apiSHBrowseForFolder(info)
            Marshal.FreeHGlobal(pszPathname)

            If retVal.Equals(IntPtr.Zero) Then
                Return DialogResult.Cancel
            Else
                Dim path As New StringBuilder(MAX_PATH)
                ' SHGetPathFromIDList returns zero for items with no file-system path, so such a
                ' selection is reported as Cancel even though the user confirmed it.
                If 0 = apiSHGetPathFromIDList(retVal, path) Then
                    Return DialogResult.Cancel
                Else
                    ' Yay, we get to succeed!
                    _selectedDirectory = path.ToString()
                End If
            End If
        Finally
            ' Runs for every return inside the Try, success or Cancel, and releases both item ID
            ' lists with the shell allocator that produced them.
            Dim sysMalloc As IMalloc = getSHMalloc()

            sysMalloc.Free(rootLocation)

            ' retVal is still zero when the user cancelled or the browse call threw, so only a
            ' real selection is freed here.
            If Not retVal.Equals(IntPtr.Zero) Then
                sysMalloc.Free(retVal)
            End If
        End Try
        ' Reached only after the path was copied, since every other branch in the Try returns
        ' Cancel.
        Return DialogResult.OK
    End Function

    Public Function GetDirectory(ByVal title As String, ByVal descriptionText As String, ByVal initialDirectory As String) As String
        Return GetDirectory(Nothing, title, descriptionText, initialDirectory)
    End Function

    ''' <summary>
    ''' Overwrites the Title, DescriptionText and InitialDirectory fields, so they persist for later
    ''' ShowDialog calls on the same instance; on Cancel it returns an empty string rather than an
    ''' earlier SelectedDirectory.
    ''' </summary>
    Public Function GetDirectory(ByVal owner As IWin32Window, ByVal title As String, ByVal descriptionText As String, ByVal initialDirectory As String) As String
        Dim selectedDir As String = ""
        Dim dialogStatus As DialogResult

        ' Client code set up

        _title = title
        _descriptionText = descriptionText
        _initialDirectory = initialDirectory

        dialogStatus = Me.ShowDialog(owner)

        If (dialogStatus = DialogResult.OK) Then
            selectedDir = Me.SelectedDirectory
        End If

        Return selectedDir
    End Function

    ''' <summary>
    ''' SHGetMalloc fills the out parameter with the shell's task allocator; its HRESULT is ignored.
    ''' </summary>
    Private Shared Function getSHMalloc() As IMalloc
        Dim sysMalloc As IMalloc = Nothing
        apiSHGetMalloc(sysMalloc)
        Return sysMalloc
    End Function

    ''' <summary>
    ''' Sets or clears the given bits in _publicOptions; for example, mask &amp;H1 with turnOn False
    ''' turns the default &amp;H3 into &amp;H2.
    ''' </summary>
    Private Sub setOptionField(ByVal mask As Integer, ByVal turnOn As Boolean)
        If turnOn Then
            _publicOptions = _publicOptions Or mask
        Else
            _publicOptions = _publicOptions And (Not mask)
        End If
    End Sub

    ''' <summary>
    ''' Called by the shell while the dialog runs. Only BFFM_INITIALIZED is handled; it arrives once
    ''' the window exists, so the caption and selection are applied then, and the function returns
    ''' zero for every message.
    ''' </summary>
    Private Function callback(ByVal hwnd As IntPtr, ByVal uMsg As Integer, _
           ByVal lParam As Integer, ByVal lpData As Integer) As Integer

        If uMsg = BFFM_INITIALIZED Then
            ' Set the window title if one was provided.
            If Not _title = String.Empty Then
                apiSetWindowText(hwnd, _title)
            End If

            ' Set the initial selection to the InitialDirectory if one was provided.
            If Not _initialDirectory = String.Empty Then
                ' wParam 1 tells the dialog that lParam is a path string rather than an item ID
                ' list; the string is marshalled as ANSI to match BFFM_SETSELECTIONA.
                apiSendMessage(hwnd, BFFM_SETSELECTIONA, 1, _initialDirectory)
            End If
        End If

        Return 0
    End Function

    '--- Shell32 Declarations

    <DllImport("shell32.dll", EntryPoint:="SHGetMalloc")> _
    Private Shared Function apiSHGetMalloc(<Out()> ByRef ppMalloc As IMalloc) As Integer
    End Function

    <DllImport("shell32.dll", EntryPoint:="SHGetSpecialFolderLocation")> _
    Private Shared Function apiSHGetSpecialFolderLocation(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, <Out()> ByRef ppidl As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The Ansi CharSet binds the ANSI form, which writes the path into the StringBuilder created
    ''' with a capacity of MAX_PATH characters.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="SHGetPathFromIDList", CharSet:=CharSet.Ansi)> _
    Private Shared Function apiSHGetPathFromIDList(ByVal pidl As IntPtr, ByVal pszPath As StringBuilder) As Integer
    End Function

    <DllImport("shell32.dll", EntryPoint:="SHBrowseForFolder", CharSet:=CharSet.Ansi)> _
    Private Shared Function apiSHBrowseForFolder(ByRef lpbi As BROWSEINFO) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="GetActiveWindow")> _
    Private Shared Function apiGetActiveWindow() As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Ansi)> _
    Private Shared Function apiSendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowText", CharSet:=CharSet.Ansi)> _
    Private Shared Function apiSetWindowText(ByVal hWnd As IntPtr, ByVal lpString As String) As Integer
    End Function
End Class
End Namespace
