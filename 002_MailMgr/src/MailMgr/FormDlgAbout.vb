Option Explicit On

Imports System.Runtime.InteropServices

Namespace MailMgr
    ' *********************************************************************
    '  About Form.
    ' *********************************************************************


    '***********************************************************************
    '  Procedure : About
    '***********************************************************************
    Partial Public Class FormDlgAbout

        Public Sub New()
            MyBase.New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        ' * * * * * Events * * * * * 

        ' Form Load Event.
        Private Sub FormDlgAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Icon
            pictureAppIcon.Image = getAppIconImage()

            ' Application.Info.
            Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim asmProduct As System.Reflection.AssemblyProductAttribute = CType(System.Attribute.GetCustomAttribute(myAssembly, GetType(System.Reflection.AssemblyProductAttribute)), System.Reflection.AssemblyProductAttribute)
            Dim asmCompany As System.Reflection.AssemblyCompanyAttribute = CType(System.Attribute.GetCustomAttribute(myAssembly, GetType(System.Reflection.AssemblyCompanyAttribute)), System.Reflection.AssemblyCompanyAttribute)
            Dim asmCopyright As System.Reflection.AssemblyCopyrightAttribute = CType(System.Attribute.GetCustomAttribute(myAssembly, GetType(System.Reflection.AssemblyCopyrightAttribute)), System.Reflection.AssemblyCopyrightAttribute)
            '
            labelProduct.Text = asmProduct.Product
            labelEdition.Text = AppValue.EditionName
            Dim osVer As Version = myAssembly.GetName.Version
            ' For an assembly version of 2.5.1234.0 the label reads "2.5 ( 2.5.1234.0 )": the
            ' short major.minor form comes first, then the full version.
            labelVersion.Text = osVer.Major.ToString() & "." & osVer.Minor.ToString() & " ( " & osVer.ToString() & " )"
            labelCompany.Text = asmCompany.Company
            labelCopyright.Text = asmCopyright.Copyright
            '
            labelInfo1.Text = "You can buy the source code of this software."
            labelInfo2.Text = "Please see web site for further details."
        End Sub

        ' Link Clicked Event.
        Private Sub linkWebsite_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkWebsite.LinkClicked
            ' Any failure to start the shell handler is caught and ignored, so the dialog stays
            ' open.
            Try
                System.Diagnostics.Process.Start("http://www.vendor.example/en/")
            Catch
            End Try
        End Sub

        ' * * * * * Functions & Procedures * * * * * 

        ' App Icon image.
        Private Function getAppIconImage() As System.Drawing.Image
            Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim img As System.Drawing.Image
            Dim nRes As IntPtr
            Dim sfi As New SHFILEINFO()
            ' SHGFI_ICON makes the shell put an icon handle in sfi.hIcon and return nonzero. The
            ' structure size comes from Marshal.SizeOf and tells the native side how large the
            ' buffer is.
            nRes = apiSHGetFileInfo(myAssembly.Location, 0, sfi, Marshal.SizeOf(sfi), SHGFI_ICON Or SHGFI_LARGEICON)
            If nRes <> IntPtr.Zero Then
                ' Icon.FromHandle does not take ownership of the handle. The bitmap copy is made
                ' first, and only then is the icon disposed and the handle released with
                ' DestroyIcon.
                Dim icn As System.Drawing.Icon = System.Drawing.Icon.FromHandle(sfi.hIcon)
                img = icn.ToBitmap()
                icn.Dispose()
                apiDestroyIcon(sfi.hIcon)
            Else
                ' ERROR.
                img = System.Drawing.SystemIcons.Application.ToBitmap()
            End If
            Return img
        End Function

        ' SHGetFileInfo.
        <StructLayout(LayoutKind.Sequential)> Private Structure SHFILEINFO
            Public hIcon As IntPtr ' : icon
            Public iIcon As Integer ' : icoIndex 
            Public dwAttributes As Integer ' SFGAO_ flags 
            ''' <summary>
            ''' The fixed string sizes must match the native structure's layout, or the fields after
            ''' them are read at the wrong offsets.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
        End Structure

        Private Declare Function apiSHGetFileInfo Lib "shell32.dll" Alias "SHGetFileInfo" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
        Private Declare Function apiDestroyIcon Lib "user32.dll" Alias "DestroyIcon" (ByVal hIcon As IntPtr) As Boolean
        Private Const MAX_PATH As Integer = 260
        Private Const SHGFI_ICON As Integer = &H100
        ''' <summary>
        ''' This flag is zero, so OR-ing it in leaves the flags unchanged; the large icon is the
        ''' shell's default size.
        ''' </summary>
        Private Const SHGFI_LARGEICON As Integer = 0      '  'Large icon

    End Class
End Namespace
