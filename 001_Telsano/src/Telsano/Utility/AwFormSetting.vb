Imports System
Imports System.Windows.Forms

Imports Telsano.Setting

Namespace Telsano.Utility
    ''' <summary>
    ''' Saves each form's position and size to an ini file, under a section named after Form.Name,
    ''' and restores them from it.
    ''' </summary>
    Public Class AwFormSetting

#Region "Private Member Variable"
        ''' <summary>
        ''' The initializer's default-path AwIni is replaced by whichever constructor runs.
        ''' </summary>
        Private _ini As New AwIni
#End Region ' End of "Private Member Variable"

#Region " Public Method "
        Public Sub New(ByVal fileName As String)
            Me._ini = New AwIni(fileName)
        End Sub

        Public Sub New()
            Me._ini = New AwIni(Application.StartupPath & "\" & Application.ProductName & ".ini")
        End Sub

        Public Sub SaveLocation(ByVal target As Form)
            ' Saves only in the Normal state, so minimized or maximized bounds never overwrite the
            ' stored values.
            If target.WindowState = FormWindowState.Normal Then
                Me._ini.WriteValue(target.Name, "Left", target.Left.ToString())
                Me._ini.WriteValue(target.Name, "Top", target.Top.ToString())
            End If
        End Sub

        Public Sub RestoreLocation(ByVal target As Form)
            ' The empty defaults make Integer.Parse throw when nothing is stored, and that skips
            ' the restore.
            Dim left As String = Me._ini.GetValue(target.Name, "Left", "")
            Dim top As String = Me._ini.GetValue(target.Name, "Top", "")

            Try
                ' If Left parses but Top does not, Left has already moved the form.
                target.Left = Integer.Parse(left)
                target.Top = Integer.Parse(top)
                ' A stored position stays: Mono applies the start position only after Load.
                target.StartPosition = FormStartPosition.Manual
            Catch
            End Try
        End Sub

        Public Sub SaveSize(ByVal target As Form)
            If target.WindowState = FormWindowState.Normal Then
                Me._ini.WriteValue(target.Name, "Width", target.Width.ToString())
                Me._ini.WriteValue(target.Name, "Height", target.Height.ToString())
            End If
        End Sub

        Public Sub RestoreSize(ByVal target As Form)
            ' The defaults are the form's current size, so missing values leave it unchanged.
            Dim width As String = Me._ini.GetValue(target.Name, "Width", target.Width.ToString())
            Dim height As String = Me._ini.GetValue(target.Name, "Height", target.Height.ToString())

            Try
                target.Width = Integer.Parse(width)
                target.Height = Integer.Parse(height)
            Catch
            End Try
        End Sub
#End Region ' End of Public Method 
    End Class
End Namespace
