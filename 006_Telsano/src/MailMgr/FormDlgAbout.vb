Imports System.Runtime.InteropServices

Namespace MailMgr
Public Class FormDlgAbout

#Region "手動生成コード"
    '/// <summary>
    '/// 開くアプリケーションファイルパス
    '/// </summary>
    Const MAX_PATH As Integer = 260

    '/// <summary>
    '/// アイコン取得時のフラグ
    '/// </summary>
    Const SHGFI_ICON As Integer = &H100
    ''' <summary>
    ''' Large icon is the zero flag, so OR-ing it with SHGFI_ICON only states the default size
    ''' explicitly.
    ''' </summary>
    Const SHGFI_LARGEICON As Integer = &H0

    '/// <summary>
    '/// SHFILEINFO構造体
    '/// </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure SHFILEINFO
        Public hIcon As IntPtr ' : アイコン
        Public iIcon As Integer ' : アイコンインデックス
        Public dwAttributes As Integer ' : SFGAO_フラグ
        ''' <summary>
        ''' Fixed-length inline strings keep the managed layout the same size as the native
        ''' structure, which Marshal.SizeOf then reports to the API.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> _
        Public szDisplayName As String ' : 表示名
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
        Public szTypeName As String ' : 型名
    End Structure

    '/// <summary>
    '/// Win32 SHGetFileInfo関数
    '/// </summary>
    <DllImport("shell32.dll", EntryPoint:="SHGetFileInfo")> _
    Private Shared Function apiSHGetFileInfo(ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
    End Function

    '/// <summary>
    '/// Win32 DestroyIcon関数
    '/// </summary>
    <DllImport("user32.dll", EntryPoint:="DestroyIcon")> _
    Private Shared Function apiDestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function
#End Region

    Public Sub New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub

    Private Sub FormDlgAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        pictureAppIcon.Image = getAppIconImage()

        Dim myAssm As System.Reflection.Assembly
        myAssm = System.Reflection.Assembly.GetExecutingAssembly

        Dim asap As System.Reflection.AssemblyProductAttribute
        Dim asac As System.Reflection.AssemblyCompanyAttribute
        Dim asacr As System.Reflection.AssemblyCopyrightAttribute
        ' Each of these attributes is expected to be declared on the assembly, because the label
        ' assignments below read their properties directly.
        asap = Attribute.GetCustomAttribute(myAssm, GetType(System.Reflection.AssemblyProductAttribute))
        asac = Attribute.GetCustomAttribute(myAssm, GetType(System.Reflection.AssemblyCompanyAttribute))
        asacr = Attribute.GetCustomAttribute(myAssm, GetType(System.Reflection.AssemblyCopyrightAttribute))

        labelProduct.Text = asap.Product
        labelEdition.Text = AppValue.EditionName

        Dim asmVersion As Version = myAssm.GetName.Version
        labelVersion.Text = asmVersion.Major.ToString & "." & asmVersion.Minor.ToString & " ( " & asmVersion.ToString & " )"
        labelCompany.Text = asac.Company
        labelCopyright.Text = asacr.Copyright

        labelInfo1.Text = "You can buy the source code of this software."
        labelInfo2.Text = "Please see web site for further details."
    End Sub

    Private Sub linkWebsite_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkWebsite.LinkClicked
        Try
            ' Any failure to start the browser is swallowed, so clicking the link never raises an
            ' error to the user.
            Process.Start("http://www.mailtools.example/en/")
        Catch
        End Try
    End Sub

    Private Function getAppIconImage() As System.Drawing.Image
        Dim myAssm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

        Dim sfi As New SHFILEINFO
        Dim hRet As IntPtr = apiSHGetFileInfo(myAssm.Location, _
                                              0, _
                                              sfi, _
                                              Marshal.SizeOf(sfi), _
                                              SHGFI_ICON Or SHGFI_LARGEICON)
        ' A non-zero return means the call succeeded and sfi.hIcon holds a shell-allocated icon
        ' handle.
        If Not hRet.Equals(IntPtr.Zero) Then
            Try
                ' Icon.FromHandle does not take ownership of the handle. ToBitmap copies the image
                ' first, and the Finally block then frees the handle even though Return leaves
                ' from inside it.
                Using ico As System.Drawing.Icon = Icon.FromHandle(sfi.hIcon)
                    Return ico.ToBitmap
                End Using
            Finally
                apiDestroyIcon(sfi.hIcon)
            End Try
        Else
            ' When the shell lookup fails, the generic application icon is used so the picture box
            ' is never left empty.
            Return SystemIcons.Application.ToBitmap
        End If
    End Function

End Class
End Namespace
