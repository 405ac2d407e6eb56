Imports System.Runtime.InteropServices
Namespace MailMgr
Public Class FormDlgAbout
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Private Sub FormDlgAbout_Load(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles MyBase.Load

        ' App icon
        pictureAppIcon.Image = getAppIconImage()

        Dim asm As System.Reflection.Assembly
        asm = System.Reflection.Assembly.GetExecutingAssembly()

        Dim title As System.Reflection.AssemblyProductAttribute
        ' Each attribute lookup returns Nothing when the assembly lacks that attribute, so the
        ' label assignments below need all three attributes to be declared.
        title = CType(System.Attribute.GetCustomAttribute( _
            asm, GetType(System.Reflection.AssemblyProductAttribute)), _
            System.Reflection.AssemblyProductAttribute)

        Dim company As System.Reflection.AssemblyCompanyAttribute
        company = CType(System.Attribute.GetCustomAttribute( _
            asm, GetType(System.Reflection.AssemblyCompanyAttribute)), _
            System.Reflection.AssemblyCompanyAttribute)

        Dim copyright As System.Reflection.AssemblyCopyrightAttribute
        copyright = CType(System.Attribute.GetCustomAttribute( _
            asm, GetType(System.Reflection.AssemblyCopyrightAttribute)), _
            System.Reflection.AssemblyCopyrightAttribute)

        Dim version As System.Version = asm.GetName().Version

        labelProduct.Text = title.Product
        labelEdition.Text = AppValue.EditionName
        labelVersion.Text = _
            version.Major.ToString() & "." & version.Minor.ToString() & _
            " ( " & version.ToString() & " )"
        labelCompany.Text = company.Company
        labelCopyright.Text = copyright.Copyright
        labelInfo1.Text = "You can buy the source code of this software."
        labelInfo2.Text = "Please see web site for further details."

    End Sub

    Private Sub linkWebsite_LinkClicked(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
                                        Handles linkWebsite.LinkClicked

        ' A failure to start a browser is swallowed, so the click then does nothing.
        Try
            ' Process.Start with a URL hands it to the shell's default handler instead of running
            ' a program.
            System.Diagnostics.Process.Start("http://www.vendor-site.example/en/")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the executable's large shell icon as a bitmap.
    ''' </summary>
    Private Function getAppIconImage() As Image

        Dim asm As System.Reflection.Assembly
        asm = System.Reflection.Assembly.GetExecutingAssembly()

        Dim appIcon As Image        ' icon image
        ' Get Icon
        Dim fi As SHFILEINFO = New SHFILEINFO()
        ' The call passes the assembly file's path with SHGFI_ICON so the shell writes an icon
        ' handle into fi.hIcon. The attribute argument is 0 because no attribute flag is given.
        Dim r As IntPtr = apiSHGetFileInfo( _
            asm.Location, 0, fi, Marshal.SizeOf(fi), SHGFI_ICON)
        ' A zero return means the shell gave no icon, so the standard application icon is used
        ' instead.
        If Not (r = IntPtr.Zero) Then
            ' FromHandle does not take ownership of the native handle, so it must be freed
            ' explicitly. ToBitmap makes a separate bitmap first, which lets the icon be destroyed
            ' on the next line.
            appIcon = System.Drawing.Icon.FromHandle(fi.hIcon).ToBitmap()
            apiDestroyIcon(fi.hIcon)
        Else
            appIcon = System.Drawing.SystemIcons.Application.ToBitmap()
        End If

        Return appIcon
    End Function


#Region "P/Invoke"

    ''' <summary>
    ''' ByRef lets the shell fill the caller's structure in place, so the icon handle is read from
    ''' it after the call.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="SHGetFileInfo")> Private Shared Function apiSHGetFileInfo( _
        ByVal pszPath As String, _
        ByVal dwFileAttributes As Integer, _
        ByRef psfi As SHFILEINFO, _
        ByVal cbFileInfo As Integer, _
        ByVal uFlags As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="DestroyIcon")> Private Shared Function apiDestroyIcon( _
        ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Field order and sizes must match the native SHFILEINFO, since Marshal.SizeOf of this layout
    ''' is passed as the buffer size.
    ''' </summary>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        ''' <summary>
        ''' Fixed inline buffers of 260 and 80 characters mirror the native character arrays, so the
        ''' marshalled size matches the native one.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> _
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
        Public szTypeName As String
    End Structure

    Private Const MAX_PATH As Integer = 260
    Private Const SHGFI_ICON As Integer = &H100
    Private Const SHGFI_LARGEICON As Integer = &H0
#End Region

End Class
End Namespace
